' Handles schedule requests that arrive as Fluorine ASObject maps, and builds the SQL temp tables
' a schedule update works with. logChangeEvents turns client-reported edits into project log
' entries and automation events, then sends one assignment-complete notification per listed
' element. updateTaskUserBuckets either saves task-user hour rows directly or, for large batches,
' hands the project key to a CrossProjectPreds queue. updateScheduleCreateTables creates six #
' tables in a fixed order and stops at the first one that fails. Option Strict Off allows the
' late-bound ASObject indexing, the Object-to-string comparisons and the implicit
' Object-to-ASObject conversions in the loops.
Option Strict Off
Imports System.Linq
Imports WJAPI.Data
Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonObjects
Imports System.Math
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation


    Function logChangeEvents(ByVal [request] As ASObject) As ASObject
        ' When initRequest returns False, the method returns the current response at once, so
        ' nothing is logged and no notification is sent.
        If Not initRequest(request, True, False) Then Return response

        Dim pk As Long
        Dim pn As String
        Dim el As Array
        Dim nl As Array
        Dim log As ASObject
        Dim n As ASObject
        Dim msg As String

        Dim cbt As Long
        Dim pbt As Long
        Dim ocm As Long
        Dim ncm As Long
        Dim pdt As Long

        Dim fromuser As String
        Dim touser As String

        pk = OverrideBlank(parms("projectKey"), 0L, "")
        pn = f.GetProjectNumber(pk)
        ' Both arrays come straight from parms. The loops below treat each element as an ASObject
        ' through implicit conversion.
        el = DirectCast(parms("logEvents"), Array)
        nl = DirectCast(parms("notifications"), Array)

        ' An entry with a non-blank field is a date change; an entry with no field is a task
        ' reassignment. A field other than StartDate or CompleteDate matches neither branch and is
        ' skipped without a log entry.
        For Each log In el
            msg = ""
            If OverrideBlank(log("field")).Length > 0 Then
                If log("field") = "StartDate" Then
                    If OverrideBlank(log("value")).Length > 0 Then
                        ' A non-blank value is formatted with the request culture for the message;
                        ' a blank value produces the cleared message instead.
                        msg = "Start Date was changed To " + FormatDate(OverrideBlank(log("value")), culture, 0)
                    Else
                        msg = "Start Date was cleared "
                    End If
                    ' The automation event is raised for both a change and a clear, so on a clear
                    ' it carries whatever FormatDate returns for the blank value.
                    addAutomationEvent("project", "startDate", pk, "", FormatDate(OverrideBlank(log("value")), culture, 0), Nothing, False, Nothing)
                    f.LogEvent(companyKey, userKey, "Project", pk, "Project Start Date Changed", pk, msg, pn, "", 0L)
                ElseIf log("field") = "CompleteDate" Then
                    If OverrideBlank(log("value")).Length > 0 Then
                        msg = "Complete Date was changed To " + FormatDate(OverrideBlank(log("value")), culture, 0)
                    Else
                        msg = "Complete Date was cleared "
                    End If
                    ' This mirrors the start-date branch, but uses the endDate automation key and
                    ' the complete-date log title.
                    addAutomationEvent("project", "endDate", pk, "", FormatDate(OverrideBlank(log("value")), culture, 0), Nothing, False, Nothing)
                    f.LogEvent(companyKey, userKey, "Project", pk, "Project Complete Date Changed", pk, msg, pn, "", 0L)
                End If
            Else
                ' Each key falls back to 0L through OverrideBlank, and the checks below treat 0 as
                ' absent.
                cbt = OverrideBlank(log("taskKey"), 0L, "")
                ocm = OverrideBlank(log("oldUserKey"), 0L, "")
                ncm = OverrideBlank(log("newUserKey"), 0L, "")
                pbt = OverrideBlank(log("oldServiceKey"), 0L, "")
                pdt = OverrideBlank(log("newServiceKey"), 0L, "")

                ' A user key must be positive before a user name is looked up; otherwise the name
                ' starts empty.
                If ocm > 0 Then
                    fromuser = f.GetUserName(ocm)
                Else
                    fromuser = ""
                End If
                If ncm > 0 Then
                    touser = f.GetUserName(ncm)
                Else
                    touser = ""
                End If

                ' The service description is used only when the user name is still empty. For
                ' example, oldUserKey 0 with oldServiceKey 12 puts the description of service 12
                ' on the from side of the message.
                If fromuser.Length = 0 Then
                    fromuser = f.GetServiceDescription(pbt, "")
                End If
                If touser.Length = 0 Then
                    touser = f.GetServiceDescription(pdt, "")
                End If

                ' The message reads "<task> was reassigned To <to> from <from>" and is logged
                ' against the project key, with pn passed alongside.
                f.LogEvent(companyKey, userKey, "Project", pk, "Task Reassigned", pk, OverrideBlank(f.GetTaskName(cbt)) + " was reassigned To " + touser + " from " + fromuser, pn, "", 0L)
            End If
        Next

        ' Notifications are sent only after every log entry is written. Each element supplies
        ' predKey, taskKey and userKey, each falling back to 0L, while the requester's userKey,
        ' userEmail, companyKey and automationList come from the request.
        For Each n In nl
            Notifications.sendAssignmentNotificationComplete(pk, OverrideBlank(n.Item("predKey"), 0L, ""), userKey, userEmail, companyKey, automationList, Nothing, Nothing, OverrideBlank(n.Item("taskKey"), 0L, ""), OverrideBlank(n.Item("userKey"), 0L, ""), False)
        Next

        Return setResponse()

    End Function

    Function updateTaskUserBuckets(ByVal [request] As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim app As String

        app = OverrideBlank(parms("application"))
        ' A blank application aborts the request with an exception before any rows are read or
        ' saved.
        If app.Length = 0 Then
            Throw New Exception("Application parameter Not Set")
        End If

        Dim tul As Array

        tul = DirectCast(parms("taskUsers"), Array)
        ' More than 250 rows are not saved here; only the project key is handed to a
        ' CrossProjectPreds queue. For example, exactly 250 rows still take the direct path, while
        ' 251 are queued.
        If tul.Length > 250 Then
            Dim q As New CrossProjectPreds
            q.addToQueue(OverrideBlank(parms("projectKey"), 0L, ""), False, False)
        Else
            ' The rows are saved together with the tuhKeyMap array. taskUsers is cast from parms
            ' again here rather than reusing tul.
            Dim tuh As New TaskUserHour(app, DirectCast(parms("taskUsers"), Array), companyKey, userKey)
            tuh.save(DirectCast(parms("tuhKeyMap"), Array), Nothing)
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns True only if all six creations succeed. On the first failure it appends an error,
    ''' returns False and leaves any tables already created in place. SQL Server # tables exist only
    ''' for the connection session, so any code that fills or reads them must run on that same
    ''' session.
    ''' </summary>
    Function updateScheduleCreateTables() As Boolean
        Dim sql As String
        d.RemoveParameters(False)

        '* tTask
        sql = "create table #tTask ( "
        ' Every column is nullable, so an insert can supply any subset of columns.
        sql &= " TaskKey int null "
        sql &= ",ProjectKey int null"
        sql &= ",TaskID nvarchar(30) null"
        sql &= ",TaskName nvarchar(500) null"
        sql &= ",Description nvarchar(MAX) null"
        sql &= ",TaskType smallint null"
        sql &= ",SummaryTaskKey int null"
        sql &= ",BudgetTaskKey int null"
        ' The tab before money is ordinary whitespace to SQL Server.
        sql &= ",HourlyRate	money null"
        sql &= ",Markup Decimal(24,4) null"
        sql &= ",IOCommission Decimal(24,4) null"
        sql &= ",BCCommission Decimal(24,4) null"
        sql &= ",ShowDescOnEst tinyint null"
        sql &= ",ServiceKey int null"
        sql &= ",Taxable tinyint null"
        sql &= ",Taxable2 tinyint null"
        sql &= ",WorkTypeKey int null"
        sql &= ",BaseStart smalldatetime null"
        sql &= ",BaseComplete smalldatetime null"
        sql &= ",PlanStart smalldatetime null"
        sql &= ",PlanComplete smalldatetime null"
        sql &= ",PlanDuration int null"
        sql &= ",ActStart smalldatetime null"
        sql &= ",ActComplete smalldatetime null"
        sql &= ",PercComp int null"
        sql &= ",TaskConstraint smallint null"
        sql &= ",Comments varchar(4000) null"
        sql &= ",ScheduleTask tinyint null"
        sql &= ",TrackBudget tinyint null"
        sql &= ",MoneyTask tinyint null"
        sql &= ",HideFromClient tinyint null"
        sql &= ",MustFinishOnPredComplete tinyint null"
        sql &= ",AllowAnyone tinyint null"
        sql &= ",MasterTaskKey int null"
        sql &= ",ConstraintDate smalldatetime null"
        sql &= ",WorkAnyDay int null"
        sql &= ",PercCompSeparate int null"
        sql &= ",ProjectOrder int null"
        sql &= ",DisplayOrder int null"
        sql &= ",TaskLevel int null"
        sql &= ",TaskAssignmentTypeKey int null"
        sql &= ",TaskPriorityKey int null"
        sql &= ",ShowOnCalendar int null"
        sql &= ",EventStart smalldatetime null"
        sql &= ",EventEnd smalldatetime null"
        sql &= ",TimeZoneIndex int null"
        sql &= ",DueBy varchar(200) null"
        sql &= ",ReviewedByTraffic int null"
        sql &= ",ReviewedByDate smalldatetime null"
        sql &= ",ReviewedByKey int null"
        sql &= ",PredecessorsComplete int null"
        sql &= ",CompletedByDate datetime null"
        sql &= ",CompletedByKey int null"
        sql &= ",OrigPercComp int null"
        sql &= ",OrigActStart smalldatetime null"
        sql &= ",OrigActComplete smalldatetime null"
        sql &= ",NewTaskKey int null "
        sql &= ",NewSummaryTaskKey int null "
        sql &= ",NewBudgetTaskKey int null "
        sql &= ",TaskStatus int null"
        '* note is not used for any processing, just filled by schedule app
        sql &= ",ScheduleNote varchar(200) null"
        sql &= ",TimelineSegmentKey int null"
        sql &= ",FromTaskKey int null"
        ' #tTask, #tTaskPredecessor, #tTaskUser and #tAssignment each carry an Action column;
        ' #NewKeys and #CopyToDos do not.
        sql &= ",Action int null"
        sql &= ",ConstraintDayOfTheWeek int null"
        sql &= ",ExcludeFromStatus tinyint null"
        sql &= ",TimelineSegmentDisplayName varchar(200) null"
        sql &= ",TCProjectStatusKey int null"
        sql &= ",AllowAllocatedHours tinyint null"
        sql &= ",HideFromDeliverable tinyint null"
        sql &= ",AvalaraTaxCodeKey int null"
        sql &= ",RecurringFreq smallint null"
        sql &= ",RecurringMax smallint null"
        sql &= ",RecurringParentKey int null"
        sql &= ",RecurringOrder int null"
        sql &= ",OrigRecurringStart smalldatetime null"
        sql &= ",ModifiedOccurrence tinyint null"
        sql &= ",RecurringSetPos smallint null"
        sql &= ",RecurringWeekday smallint null"
        sql &= ",NoTimeEntry tinyint null)"

        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            ' #tTask is created first, so a failure here leaves no temp table behind.
            appendError("The schedule could Not be updated, #tTask creation failed", "row", "", "")
            Return False
        End Try

        '* tTaskPredecessor
        sql = "create table #tTaskPredecessor ( "
        sql &= " TaskPredecessorKey int null "
        sql &= ",TaskKey int null"
        sql &= ",PredecessorKey int null"
        sql &= ",Type varchar(10) null"
        sql &= ",Lag int null"
        sql &= ",InWeeks tinyint null"
        ' ValidKeys is a smallint, unlike the int key columns around it.
        sql &= ",ValidKeys smallint null"
        sql &= ",Action int null)"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            appendError("The schedule could Not be updated, #tTaskPredecessor creation failed", "row", "", "")
            Return False
        End Try

        '* TaskUser
        sql = "create table #tTaskUser ( "
        sql &= " UserKey int null "
        sql &= ",TaskKey int null "
        sql &= ",Hours Decimal(24, 4) null"
        sql &= ",PercComp int null"
        sql &= ",ActStart smalldatetime null"
        sql &= ",ActComplete smalldatetime null"
        sql &= ",ReviewedByTraffic int null"
        sql &= ",ReviewedByDate smalldatetime null"
        sql &= ",ReviewedByKey int null "
        sql &= ",CompletedByDate datetime null"
        sql &= ",CompletedByKey int null"
        sql &= ",TaskUserKey int null"
        sql &= ",ServiceKey int null"
        sql &= ",Subject varchar(500) null"
        ' Description here is a text column, while ADescription and OrigADescription below are
        ' nvarchar(MAX).
        sql &= ",Description text null"
        sql &= ",Comments varchar(4000) null"
        sql &= ",DeliverableKey int null "
        sql &= ",APlanStart smalldatetime null "
        sql &= ",APlanComplete smalldatetime null "
        sql &= ",ADescription nvarchar(MAX) null "
        sql &= ",ManualAdjustment tinyint null"
        sql &= ",PercAssigned int null"
        sql &= ",OrigPercComp int null"
        sql &= ",OrigActStart smalldatetime null"
        sql &= ",OrigActComplete smalldatetime null"
        sql &= ",OrigADescription nvarchar(MAX) null"
        sql &= ",LogManualFlagOffComment varchar(300) null"
        sql &= ",OldPercComp int null"
        sql &= ",PercCompSeparate int null"
        sql &= ",TaskUserStatusKey int null"
        sql &= ",Action int null)"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            appendError("The schedule could Not be updated, #tTaskUser creation failed", "row", "", "")
            Return False
        End Try

        '* tAssignment
        sql = "create table #tAssignment ( "
        sql &= "AssignmentKey int null"
        sql &= ", UserKey int null"
        sql &= ", HourlyRate money null"
        sql &= ", Action int null)"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            appendError("The schedule could Not be updated, #tAssignment creation failed", "row", "", "")
            Return False
        End Try

        '* NewKeys
        sql = "create table #NewKeys ( "
        ' #NewKeys pairs an OldKey with a NewKey under an Entity name of up to 50 characters.
        sql &= "Entity VARCHAR(50) null"
        sql &= ", OldKey int null"
        sql &= ", NewKey int null)"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            ' This message and the #CopyToDos message are identical, unlike the earlier ones that
            ' name their table.
            appendError("The schedule could Not be updated, a table creation failed", "row", "", "")
            Return False
        End Try

        'Create CopyToDos table
        sql = "CREATE TABLE #CopyToDos"
        ' #CopyToDos pairs a FromTaskKey with a NewTaskKey, matching the names of two #tTask
        ' columns.
        sql &= "(FromTaskKey int NULL,"
        sql &= "NewTaskKey int NULL)"
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            appendError("The schedule could Not be updated, a table creation failed", "row", "", "")
            Return False
        End Try

        ' Reached only after all six tables exist on the session.
        Return True
    End Function


End Class
End Namespace
