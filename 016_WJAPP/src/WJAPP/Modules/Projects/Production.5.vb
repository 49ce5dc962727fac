' Serves remote requests for project production screens: task users, activity diaries with
' attachments, deliverable fixes, write-off reasons, key people strings, timelines, diary
' subscriptions and saving to-do activities. Each public handler first calls initRequest, reads
' values from parms with u.OverrideBlank defaults, and fills the shared db parameter list before
' running a stored procedure. Results go into data or through addTable, and setResponse returns
' them. The parameter list is shared between queries, so each query starts with RemoveParameters.
' updateToDo chains custom-field validation, the save, event logging, task-user assignment,
' rescheduling, a temporary recipient table and notification email.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJFW = GALTEVIO.Framework

Namespace WJAPP.Modules.Projects

  Partial Public Class Production
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " tTaskUser "

    ''' <summary>
    ''' Does not call initRequest itself, so it uses the parms, userKey and data already set for the
    ''' current request. The assigned users are stored under "assignedUsers" with only the UserKey
    ''' and UserName columns.
    ''' </summary>
    Private Sub getTaskUsers(ByVal request As ASObject)
      ' A missing or blank TaskKey becomes 0 and is still sent to the procedure.
      Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0, "")
      db.RemoveParameters()
      db.AddParameter("@TaskKey", taskKey)
      db.AddParameter("@UserKey", userKey)
      data.Add("assignedUsers", db.ExecuteASObject("sptTaskUserGetListForTask", "UserKey|UserName"))
    End Sub

#End Region

    ''' <summary>
    ''' Returns the activity diary for one entity, all attachments of the listed activities,
    ''' optional WebDAV setup and the count of active activity types.
    ''' </summary>
    Public Function getConversations(ByVal request As ASObject) As ASObject
      If initRequest(request, True) = False Then Return response
      Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")
      ' Entity defaults to "tProject" when not supplied.
      Dim entity As String = u.OverrideBlank(parms("Entity"), "tProject")
      Dim visibleToClient As Long = u.OverrideBlank(parms("VisibleToClient"), 0, "")
      Dim projectDiary As Integer = u.OverrideBlank(parms("forProject"), 0, "")
      Dim includeActivities As Integer = u.OverrideBlank(parms("includeActivities"), 0, "")
      Dim activityKey As Integer = u.OverrideBlank(parms("ActivityTypeKey"), 0, "")
      Dim taskKey As Integer = u.OverrideBlank(parms("TaskKey"), 0, "")
      Dim searchText As String = u.OverrideBlank(parms("SearchText"), "")
      ' Both flags start at 1 and go straight to sptActivityGetDiary. Only a non-empty SearchText
      ' sets them to 0.
      Dim rootOnly As Integer = 1
      Dim getLatestOnly As Integer = 1
      ' Loaded for the user's TimeZoneIndex, which is used for the date conversions below.
      Dim userRights As New WJFW.Rights(userKey, True)
      'if we are search, return root and children
      If searchText.Length > 0 Then
        rootOnly = 0
        getLatestOnly = 0
      End If

      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@Entity", entity)
      db.AddParameter("@EntityKey", entityKey)
      ' Start and end dates are always sent as null. The request has no way to set them.
      db.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
      db.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
      db.AddParameter("@VisibleToClient", visibleToClient)
      ' The caller's key goes in @SubscribedUserKey, not @UserKey.
      db.AddParameter("@UserKey", DBNull.Value)
      db.AddParameter("@SubscribedUserKey", userKey)
      db.AddParameter("@ActivityKey", DBNull.Value)
      db.AddParameter("@RootOnly", rootOnly)
      db.AddParameter("@ProjectDiary", projectDiary)
      db.AddParameter("@IncludeActivities", includeActivities)
      db.AddParameter("@ActivityTypeKey", activityKey)
      db.AddParameter("@GetLatestOnly", getLatestOnly)
      db.AddParameter("@TaskKey", taskKey)
      db.AddParameter("@SearchText", searchText)
      Dim dt = db.ExecuteDataTable("sptActivityGetDiary")
      ' Converts these three columns in place to the user's time zone before the table is sent.
      u.TableToLocalTime(dt, "DateUpdated", userRights.TimeZoneIndex)
      u.TableToLocalTime(dt, "DateAdded", userRights.TimeZoneIndex)
      u.TableToLocalTime(dt, "ThreadSort", userRights.TimeZoneIndex)
      ' Runs before addTable and before the attachment loop reads dt.Rows, so both use the table
      ' as removePrivate leaves it.
      WJAPP.Modules.CM.Activity.removePrivate(dt, userKey, dt.Columns("EntityKey"))
      addTable(dt, "diary")

      'add all attachment for the activities above
      Dim attachments As DataTable = Nothing
      ' Calls getAttachments once per diary row. The combined table copies its schema from the
      ' first result that has rows. Example: rows with 0, 2 and 1 attachments give a table created
      ' at the second row and holding 3 rows. If no row has attachments, attachments stays Nothing
      ' and that is what is passed to addTable.
      For Each dr As DataRow In dt.Rows
        Dim att As DataTable = New DataTable
        att = Framework.CommonObjects.ActivityCore.getAttachments(dr("EntityKey"), companyKey, userKey, "tActivity")
        For Each attdr In att.Rows
          If attachments Is Nothing Then : attachments = att.Clone : End If
          attachments.ImportRow(attdr)
        Next
      Next

      ' Only a loadWebDav value of 1 calls initWebdav, which receives data to write into.
      If u.OverrideBlank(parms( _
                         "loadWebDav"), _
                         0, "") = 1 Then
        WJFW.WebDAVUtils.initWebdav(companyKey, userKey, data)
      End If
      addTable(attachments, "attachments")

      ' Add in Activity Types
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@Entity", DBNull.Value)
      db.AddParameter("@Active", 1)
      ' dt is reused for the activity type list. Only its row count is returned, not the rows.
      dt = db.ExecuteDataTable("sptActivityTypeGetList")
      response("data")("activityTypeCount") = dt.Rows.Count
      Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the deliverable fixes for ProjectKey. A missing key is sent as 0, and the procedure
    ''' still runs.
    ''' </summary>
    Public Function loadDeliverableFixes(ByVal request As ASObject) As ASObject
      If initRequest(request, True) = False Then Return response
      Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")

      db.RemoveParameters()
      db.AddParameter("@ProjectKey", projectKey)

      data.Add("deliverableFixes", db.ExecuteDataTable("sptDeliverableGetFixes"))
      Return setResponse()
    End Function

    Public Function getWriteOffReasons(ByVal request As ASObject) As ASObject
      If initRequest(request, True) = False Then Return response
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      data.Add("reasons", db.ExecuteDataTable("sptWriteOffReasonGetActiveList"))

      ' The project row is looked up and added under "Project" only when ProjectKey is positive.
      If u.OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then data("Project") = u.getASObjectFromDataRow(proj.GetProjectRow(u.OverrideBlank(parms("ProjectKey"), 0, "")))
      Return setResponse()
    End Function

    Public Function getProjectKeyPeople(ByVal request As ASObject) As ASObject
      If initRequest(request, True) = False Then Return response

      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      Dim dv As DataView = db.ExecuteDataView("sptStringCompanyGetList")
      ' The filter keeps only rows whose StringGroupName equals 'Projects'. ToTable copies just
      ' those rows into the table that is sent.
      dv.RowFilter = "StringGroupName = 'Projects'"
      addTable(dv.ToTable, "KeyPeople")
      Return setResponse()
    End Function

    Public Function getTimelines(ByVal request As ASObject) As ASObject
      If initRequest(request, True) = False Then Return response
      Dim fw As New GALTEVIO.Framework.Functions()
      ' The "keys" parameter is passed unchanged, and addTable is called without a table name.
      addTable(fw.getProjectTimelines(parms("keys")))
      Return setResponse()
    End Function

    ''' <summary>
    ''' Checks access to the activity, then hands the whole request to Diary.subscribeDiary.
    ''' </summary>
    Public Function subscribe(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then Return response
      Dim activityKey As Long = u.OverrideBlank(parms("activityKey"), 0, "")
      If checkAccess("tActivity", activityKey) = False Then Return setResponseAccessDenied()
      Dim diary As Diary = New Diary
      diary.subscribeDiary(request)
      Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a new or existing to-do, then logs events, updates task users and timing, records
    ''' email recipients and sends notifications.
    ''' </summary>
    Public Function updateToDo(ByVal request As ASObject) As ASObject
      If initRequest(request) = False Then Return response
      Dim plat As New WJFW.DBSession()
      plat.Load("user", userKey)


      ' When scheduleMode is true, the assigned user is not added to the task below.
      Dim reschedule As Boolean = u.OverrideBlank(parms("scheduleMode"), False, "")
      Dim activity As ASObject = parms("activity")
      ' TaskCompleted is sent to the procedure and drives rescheduling and task notifications.
      ' MarkedCompleted only controls the "Completed" log entry and the completion email.
      Dim taskCompleted As Integer = u.OverrideBlank(activity("TaskCompleted"), 0, "")
      Dim markedCompleted As Integer = u.OverrideBlank(activity("MarkedCompleted"), 0, "") ' sending completed as a number not a checkbox
      Dim projectKey As Long = u.OverrideBlank(activity("ProjectKey"), 0, "")
      Dim taskKey As Long = u.OverrideBlank(activity("TaskKey"), 0, "")
      Dim assignedUserKey As Long = u.OverrideBlank(activity("AssignedUserKey"), 0, "")
      Dim newAct As Boolean = False
      Dim projectNumber As String = ""
      Dim activityKey As Long = u.OverrideBlank(activity("ActivityKey"), 0, "")

      ' The access check applies only to existing activities. A key of 0 or less marks the
      ' activity as new.
      If activityKey > 0 And checkAccess("tActivity", activityKey) = False Then Return setResponseAccessDenied()
      If activityKey <= 0 Then
        newAct = True
      End If
      If projectKey > 0 Then projectNumber = proj.GetProjectNumber(projectKey)
      Dim cfm As New WJFW.CFManager

      ' Nothing is saved unless the custom fields in activity("CF") validate. On failure, only the
      ' errors are returned.
      If cfm.validate(activity("CF")) Then
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ActivityKey", activityKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ProjectKey", u.DBValue(projectKey))
        db.AddParameter("@TaskKey", u.DBValue(taskKey))
        db.AddParameter("@AssignedUserKey", u.DBValue(assignedUserKey))
        db.AddParameter("@Subject", u.DBValue(u.OverrideBlank(activity("Subject"))))
        db.AddParameter("@Notes", u.DBValue(u.OverrideBlank(activity("Notes"))))
        db.AddParameter("@ActivityDate", u.DBDateValue(activity("ActivityDate"), False))
        db.AddParameter("@Completed", u.OverrideBlank(activity("Completed"), 0, ""))
        db.AddParameter("@TaskCompleted", taskCompleted)
        db.AddParameter("@RootActivityKey", u.OverrideBlank(activity("RootActivityKey"), 0, ""))
        db.AddParameter("@ActivityTypeKey", u.OverrideBlank(activity("ActivityTypeKey"), 0, ""))
        db.AddParameter("@VisibleToClient", u.OverrideBlank(activity("VisibleToClient"), 0, ""))
        db.ExecNonQuery("sptActivityUpdateToDo")
        ' The procedure's return value is the activity key. For a new activity it replaces 0, so
        ' the custom-field save, logs, refresh and emails all use the new key.
        activityKey = db.ReturnValue
        cfm.save(activity("CF"), "Activity", activityKey, userKey)

        If newAct Then
          If taskKey > 0 Then
            proj.LogEvent(userKey, "Activity", activityKey, "ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(
                           activity("Subject")) & """", projectNumber)
          Else
            proj.LogEvent(userKey, "Activity", activityKey, "Project ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(
                     activity("Subject")) & """", projectNumber)
          End If
        End If
        If markedCompleted = 1 Then
          If taskKey > 0 Then
            proj.LogEvent(userKey, "Activity", activityKey, "ToDo Completed", projectKey, "To Do Completed Subject """ & u.OverrideBlank(
                                       activity("Subject")) & """", projectNumber)
          Else
            proj.LogEvent(userKey, "Activity", activityKey, "Project ToDo Completed", projectKey, "Project To Do Completed Subject """ & u.OverrideBlank(
                     activity("Subject")) & """", projectNumber)
          End If
        End If
        ' The key is returned both on the response itself and inside data.
        response("ActivityKey") = activityKey
        data.Add("ActivityKey", activityKey)

        db.RemoveParameters()
        db.AddParameter("@ActivityKey", activityKey)
        db.AddParameter("@LoggedUserKey", userKey)
        ' Rereads the saved to-do so the client receives the stored values.
        data("todo") = db.ExecuteASObject("sptActivityGetToDo")

        ' Email
        If taskKey > 0 Then
          ' taskCompleted is an Integer, so any nonzero value counts as completed.
          If taskCompleted Then
            ' Update Project timing since this Task to Do was completed
            proj.RescheduleProject(projectKey, userKey, automationList)
            'send task notification
            Dim ss As New Framework.CommonObjects.Task
            ss.userKey = userKey
            ss.companyKey = companyKey
            ss.SendTaskChangeNotifications(taskKey, companyKey, userKey)
          Else
            ' Assign Users if there are any
            If reschedule = False And assignedUserKey > 0 Then
              ' Inserts the assignment only when no tTaskUser row exists for this task and user.
              ' The project is rescheduled only after such an insert.
              db.RemoveParameters()
              db.AddParameter("@TaskKey", taskKey)
              db.AddParameter("@UserKey", assignedUserKey)
              Dim tu As DataRow = db.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTaskUser (nolock) WHERE TaskKey = @TaskKey AND UserKey = @UserKey")
              If tu Is Nothing Then
                db.RemoveParameters()
                ' A TaskUserKey of 0 together with zero hours and percent complete is what this
                ' call sends for the new assignment.
                db.AddParameter("TaskUserKey", 0)
                db.AddParameter("UserKey", assignedUserKey)
                db.AddParameter("TaskKey", taskKey)
                db.AddParameter("ServiceKey", DBNull.Value)
                db.AddParameter("Hours", 0)
                db.AddParameter("PercComp", 0)
                db.AddParameter("ActStart", DBNull.Value)
                db.AddParameter("ActComplete", DBNull.Value)
                db.AddParameter("ReviewedByTraffic", 0)
                db.AddParameter("LoggedUserKey", userKey)
                db.ExecNonQuery("sptTaskUserUpdate")
                proj.RescheduleProject(projectKey, userKey, automationList)
              End If
            End If
          End If
        End If

        ' Add Users For Email Notification
        Dim emailTo As Array = parms("emailTo")
        ' When emailTo is absent, the recipient steps are skipped entirely.
        If emailTo IsNot Nothing Then
          ' Keeps one connection open so the session-scoped #UserKeys temp table stays available
          ' across the inserts and the procedure call. Auto-close is switched back on afterwards.
          db.AutoCloseConnection = False
          Dim sql As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
          db.RemoveParameters()
          db.ExecNonQuery(CommandType.Text, sql)

          ' An empty array still creates the table but runs no procedure. Entries whose UserKey is
          ' 0 or blank are skipped.
          If emailTo.Length > 0 Then
            Dim user As ASObject
            Dim emailUserKey As Long
            For i As Integer = 0 To emailTo.Length - 1
              user = emailTo(i)
              emailUserKey = u.OverrideBlank(user("UserKey"), 0, "")
              If emailUserKey > 0 Then
                sql = "INSERT #UserKeys (UserKey) VALUES (@UserKey)"
                db.RemoveParameters()
                db.AddParameter("@UserKey", emailUserKey)
                db.ExecNonQuery(CommandType.Text, sql)
              End If
            Next
            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            ' Runs on the same open connection where #UserKeys was filled.
            db.ExecNonQuery("sptActivityEmailUpdateFromToDo")
          End If
          db.AutoCloseConnection = True
        End If
        ' An email is sent for a new to-do or one marked completed. If both are true, the "added"
        ' text wins.
        If newAct Or markedCompleted = 1 Then

          Dim emailText As String = ""
          If newAct Then
            emailText = "A to-do item has been added"
          Else
            emailText = "A to-do item has been completed"

          End If

          Dim activitycore As New Framework.CommonObjects.ActivityCore
          activitycore.userKey = userKey
          activitycore.companyKey = companyKey
          activitycore.sendEmailNotification(activityKey, emailText)
        End If

      Else
        ' Only validation errors are returned, and no database change is made.
        response("errors") = cfm.errors.ToArray()
      End If
      Return setResponse()
    End Function


  End Class

End Namespace
