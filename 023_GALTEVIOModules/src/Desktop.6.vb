Imports System.Web.HttpContext
Imports GALTEVIO.Framework

Partial Public Class Desktop
    Inherits RemoteObjectHandler

#Region "Desktop"

    ''' <summary>
    ''' Saves the grid rows of daily task entries for workDate, then reschedules touched projects,
    ''' sends notifications and moves project status once per updated task. Row errors are appended
    ''' to the response while the remaining rows are still processed.
    ''' </summary>
    Public Function saveMyTasks(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        'initialize the response object 
        If Not initRequest(request, True, False) Then Return response

        '--getting parameters from request
        Dim dgData As Array = parms.Item("gridData")
        Dim itmUpdate As com.TheSilentGroup.Fluorine.ASObject
        Dim oFunc As New Framework.Functions
        Dim drUser As DataRow = oFunc.GetUserRow(userKey)
        Dim timeSheetKey As Long
        Dim dWorkDate As Date
        Dim bUpdate As Boolean = False

        ' A timesheet is needed only if some row has nonzero hours or a billing comment. The scan
        ' stops at the first such row.
        For Each itmUpdate In dgData
            If (OverrideBlank(itmUpdate("hours"), 0.0, "", 2) <> 0) Or (OverrideBlank(itmUpdate("BillingComments")) <> "") Then
                'We have hours or a billing comment and will be inserting hours, so open a timesheet if necessary
                bUpdate = True
                Exit For
            End If
        Next

        dWorkDate = CDate(parms.Item("workDate"))

        If bUpdate Then

            'we have hours lets see if we have a timesheet
            '06/25/08 - that no longer says hours..we use save to just use this as a save for task % complete

            'get the timesheet key for the workdate
            connection.RemoveParameters(False)
            connection.AddParameter("@CompanyKey", companyKey)
            connection.AddParameter("@UserKey", userKey)
            ' The date goes as a yyyyMMdd string, which the database reads the same way under any
            ' language setting.
            connection.AddParameter("@Date", dWorkDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
            connection.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
            connection.ExecNonQuery("sptTimeSheetGetByDate")

            ' A negative return means an existing submitted or approved timesheet blocks a new one
            ' for this date.
            If connection.ReturnValue < 0 Then
                appendError("A submitted or approved timesheet already exists for today's date and your time sheet options don't allow overlapping.", "row", "", "")
                Return response
            End If
            timeSheetKey = CLng(connection.GetParameterValue("@TimeSheetKey"))

        End If

        Dim RateLevel As Long = 1
        If Not drUser Is Nothing Then
            RateLevel = OverrideNull(drUser("RateLevel"), 1)
        End If
        ' Rate levels outside 1 to 5, or a missing user row, fall back to level 1.
        If RateLevel < 1 Or RateLevel > 5 Then RateLevel = 1

        'variables to hold the updated tasks
        Dim dictTaskUpdated As New Hashtable
        Dim dictTasks As New Hashtable

        ' Rows are saved when a timesheet was found, or when no row carries hours or a billing
        ' comment (percent-only save, timeSheetKey left at 0). Otherwise the single error below is
        ' returned.
        If timeSheetKey > 0 Or Not bUpdate Then
            '03/31/2016
            'added logic to only update task and allow inserting time into the tTaskUser
            'get the timesheet hours related to this tasks worked

            For Each itmUpdate In dgData
                ' Rows without a TaskKey are skipped entirely.
                If OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), "") > 0 Then

                    ' The task-user and task rows are read before the insert, so their PercComp is
                    ' the value before this save and serves as the "from" value in the log text.
                    Dim drTaskUser As DataRow = oFunc.GetTaskUser(OverrideBlank(itmUpdate("TaskUserKey"), Long.Parse(0), ""))
                    Dim drTask As DataRow = oFunc.GetTaskRow(OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), ""))
                    'validate the timesheet is under development

                    connection.RemoveParameters(False)
                    connection.AddParameter("@TaskUserKey", OverrideBlank(itmUpdate("TaskUserKey"), Long.Parse(0), ""))
                    connection.AddParameter("@UserKey", userKey)
                    connection.AddParameter("@TaskKey", DBValue(OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), ""), Long.Parse(0)))
                    connection.AddParameter("@TimeSheetKey", DBValue(timeSheetKey, Long.Parse(0)))
                    connection.AddParameter("@WorkDate", dWorkDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
                    connection.AddParameterDec("@ActualHours", OverrideBlank(itmUpdate("hours"), 0.0, "", 2))
                    connection.AddParameter("@ServiceKey", OverrideBlank(itmUpdate("ServiceKey"), Long.Parse(0), ""))
                    connection.AddParameter("@RateLevel", RateLevel)

                    connection.AddParameter("@PercComp", OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), ""))
                    connection.AddParameter("@StartTime", DBValue(itmUpdate("StartTime")))
                    connection.AddParameter("@EndTime", DBValue(itmUpdate("EndTime")))

                    connection.AddParameter("@BillingComments", DBValue(itmUpdate("BillingComments")))
                    connection.AddParameter("@Comments", DBValue(itmUpdate("Comments")))

                    connection.AddParameter("@PauseHours", 0)

                    connection.AddParameter("@TaskUpdated", SqlDbType.Int, ParameterDirection.Output)
                    connection.AddParameter("@ActStart", SqlDbType.SmallDateTime, ParameterDirection.Output)
                    connection.AddParameter("@ActComplete", SqlDbType.SmallDateTime, ParameterDirection.Output)
                    connection.ExecNonQuery("sptTimeInsertFromWidget")

                    ' Each failing row adds its own error. The loop continues, so earlier and
                    ' later rows may already be saved.
                    If connection.ReturnValue < 0 Then
                        Dim iError As Long = connection.ReturnValue
                        Select Case iError
                            Case -10
                                appendError("Cannot save hours, today's date is outside the range of the timesheet.", "row", "", "")
                            Case -201, -200
                                'based on db logic, entries on task billed on a  timesheet
                                'the following fields are start time and end time and only start time is required 
                                appendError("You are required to add a start and end time.", "row", "", "")
                            Case -202
                                'based on db logic, entries on task billed on a  timesheet
                                'the following fields are start time and end time and only start time is required 
                                appendError("You are required to add a billing comment.", "row", "", "")
                            Case Else
                                'rate not found
                                appendError("Cannot save hours, the system was not able to correctly identify a rate, please check the project and services setup (" & connection.ReturnValue & ")", "row", "", "")
                        End Select
                    Else
                        'append the unique taskkey out of the update time details widget into the unique list of calendar keys
                        If OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), "") > 0 And OverrideNull(connection.GetParameterValue("@TaskUpdated"), 0) = 1 Then
                            ' Keyed by ProjectKey so each project is rescheduled once even when
                            ' several of its tasks change.
                            If Not dictTaskUpdated.Contains(OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), "")) Then
                                dictTaskUpdated.Add(OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""))
                            End If

                            ' Keyed by TaskKey. Only the first updated row for a task is logged
                            ' and listed; later rows for the same task are saved but add nothing
                            ' here.
                            If Not dictTasks.Contains(OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), "")) Then
                                Dim sActStart As String
                                Dim sActComplete As String
                                Dim dActStart As DateTime
                                Dim dActCompleted As Date

                                If IsDate(OverrideNull(connection.GetParameterValue("@ActStart"))) Then
                                    dActStart = CDate(OverrideNull(connection.GetParameterValue("@ActStart")))
                                    sActStart = dActStart.Month & "|" & dActStart.Day & "|" & dActStart.Year
                                Else
                                    ' "||" keeps three empty date fields, so every entry always
                                    ' has ten fields. For example, task 42 on project 7 at 75%
                                    ' with 2.5 hours and no dates gives "42|7|75|2.5||||||".
                                    sActStart = "||"
                                End If
                                If IsDate(OverrideNull(connection.GetParameterValue("@ActComplete"))) Then
                                    dActCompleted = CDate(OverrideNull(connection.GetParameterValue("@ActComplete")))
                                    sActComplete = dActCompleted.Month & "|" & dActCompleted.Day & "|" & dActCompleted.Year
                                Else
                                    sActComplete = "||"
                                End If

                                dictTasks.Add(OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), ""), OverrideBlank(itmUpdate("TaskKey"), Long.Parse(0), "") & "|" & OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), "") & "|" & OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), "") & "|" & OverrideBlank(itmUpdate("hours"), 0.0, "", 2) & "|" & sActStart & "|" & sActComplete)

                                ' With PercCompSeparate = 1, the prior percent comes from the
                                ' user's task assignment; otherwise it comes from the task itself.
                                If drTask("PercCompSeparate") = 1 Then
                                    If OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), "") = 100 Then
                                        oFunc.LogEvent(CompanyKey, UserKey, "Project", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task Completed", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task " & itmUpdate("TaskID") & "-" & itmUpdate("TaskName") & " was marked completed", OverrideBlank(itmUpdate("ProjectNumber")), "", 0)
                                    Else
                                        oFunc.LogEvent(CompanyKey, UserKey, "Project", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task Percent Updated", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task " & itmUpdate("TaskID") & "-" & itmUpdate("TaskName") & " percent complete was updated to " & OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), "") & " from " & OverrideBlank(drTaskUser("PercComp"), Long.Parse(0), ""), OverrideBlank(itmUpdate("ProjectNumber")), "", 0)
                                    End If
                                Else
                                    If OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), "") = 100 Then
                                        oFunc.LogEvent(CompanyKey, UserKey, "Project", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task Completed", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task " & itmUpdate("TaskID") & "-" & itmUpdate("TaskName") & " was marked completed", OverrideBlank(itmUpdate("ProjectNumber")), "", 0)
                                    Else
                                        oFunc.LogEvent(CompanyKey, UserKey, "Project", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task Percent Updated", OverrideBlank(itmUpdate("ProjectKey"), Long.Parse(0), ""), "Task " & itmUpdate("TaskID") & "-" & itmUpdate("TaskName") & " percent complete was updated to " & OverrideBlank(itmUpdate("PercComp"), Long.Parse(0), "") & " from " & OverrideBlank(drTask("PercComp"), Long.Parse(0), ""), OverrideBlank(itmUpdate("ProjectNumber")), "", 0)
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            Next

        Else
            appendError("You do not have a current open timesheet. Please create one and then enter your hours.", "row", "", "")
        End If

        ' Runs after all rows are saved, including when some rows failed.
        For Each UpdateTasks As Object In dictTaskUpdated
            Dim iProjectKey As Long
            iProjectKey = UpdateTasks.Key
            'no need for response to the user
            oFunc.RescheduleProject(iProjectKey, Nothing, False, False)
        Next

        '02/18/2008 - notifications sent by tasks not rows
        'loop thru task updates
        ' send notifications and set status of projects
        Dim TaskInfo As Object
        Dim lTaskKey As Long
        Dim iDatePlace As Long
        Dim iDatePiece As String()
        Dim lPercComp As Long
        ' Field 1 is the project key and field 2 the submitted percent. Every entry has ten
        ' fields, so both indexes exist.
        For Each TaskInfo In dictTasks
            lTaskKey = TaskInfo.Key
            iDatePiece = TaskInfo.Value.ToString().Split("|")
            If iDatePiece.Length > 0 Then
                iDatePlace = CLng(iDatePiece(1))
                lPercComp = CLng(iDatePiece(2))
            End If
            '10/10/2013 adding logic to send assignment email on timesheet 
            '04/29/2014 moved the logic for when pass the task 1st task thru for hours save 
            '           have pass task percomp
            If OverrideBlank(parms.Item("sendAssignmentEmail"), Long.Parse(0), "") = 1 Then
                ' The assignment notice is sent only when the caller asks for it and this task was
                ' submitted at 100 percent.
                If lPercComp = Long.Parse(100) Then
                    '02/19/2016 Jira 1325
                    Dim s As New ScheduleMgr
                    oFunc.SendAssignmentNotificationComplete(iDatePlace, lTaskKey, "Task ready to begin work on", "This task is ready to begin work on.", userKey, OverrideBlank(parms("userEmail")), CInt(OverrideBlank(parms("culture"))), companyKey, s, Nothing, False, 0, 0)
                End If
            End If

            ' Sent for every updated task, whatever its percent.
            SendNotification(iDatePlace, lTaskKey, OverrideBlank(parms.Item("userEmail")), OverrideBlank(parms.Item("userName")), 0)

            'logic for project to change its project status id by the completion of a task
            Dim drSQLTask As DataRow
            ' The task is re-read after the save, so the stored percent decides the status change,
            ' not the submitted one.
            drSQLTask = connection.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & lTaskKey)
            If drSQLTask.Item("PercComp") = 100 Then
                'the code is stating the task was 100 complete and will change the project status id if
                'this task is marked with the setting.
                If OverrideBlank(drSQLTask.Item("TCProjectStatusKey"), Long.Parse(0), "") > 0 Then
                    connection.RemoveParameters(False)
                    connection.AddParameter("@ProjectKey", OverrideBlank(iDatePlace, Long.Parse(0), ""))
                    connection.AddParameter("@ProjectStatusKey", OverrideBlank(drSQLTask.Item("TCProjectStatusKey"), Long.Parse(0), ""))
                    connection.ExecNonQuery("sptProjectUpdateStatus")
                End If
            End If
        Next

        '04/29/2014 return back thru the response payload
        response.Item("taskList") = dictTasks

        'get ending time
        setEndTime()

        'append the response with debug
        Return response

    End Function

#End Region


End Class
