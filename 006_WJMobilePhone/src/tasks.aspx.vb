' Serves the mobile task and time-entry screens through two page classes. In each, Page_Load runs
' initRequest, then picks a handler by methodName. Each handler loads request values from parms
' into stored procedures or module calls, puts the results into data or oResponse, and ends with
' sendResponse. loadTimeEntry and loadTimeSheet also run without sending; they then return the
' response serialized as text, but only when methodName names their screen. Option Strict Off
' allows the late-bound comparisons and conversions on parms and row values used throughout.
Option Strict Off
Imports System.Web
Imports System.data.SqlClient
Imports GALTEVIO.Framework
Imports WJMobile.Common
Imports WJMobile.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Common
Imports System.Web.HttpUtility
Imports GALTEVIO.User
Imports SD = System.Drawing
Imports RptSmall


Partial Public Class tasks
    Inherits GALTEVIO.Framework.MobilePage

    Protected mlTaskKey, mlTaskUserKey As Long
    ''' <summary>
    ''' Passed to reportFilter.getInitList in getSetup to choose which list setup is loaded for the
    ''' user.
    ''' </summary>
    Protected listID As String = "MyTasks"
    Protected reportKey As Long
    Protected defaultSearch As String
    Protected mf As New WJMobile.Framework.Functions

    ''' <summary>
    ''' If initRequest fails, nothing more runs. A methodName with no matching Case also ends
    ''' without sendResponse.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If initRequest() = False Then Return
        Select Case methodName
            Case "searchPage" : Return
            Case "getData"
                ' Parameters are cleared first so values added for an earlier procedure are not
                ' sent with this one.
                d.RemoveParameters()
                d.AddParameter("@TaskUserKey", parms("TaskUserKey"))
                Dim ds As DataSet = d.ExecuteDataset("sptTaskUserGetMobileDetail")
                addTable(ds.Tables(0), "task")
                ' The procedure must return at least two result tables; Tables(1) throws if the
                ' second is missing.
                addTable(ds.Tables(1), "todo", , True)
                sendResponse()

            Case "myTaskUpdate" : MyTaskUpdate()
            Case "updateToDo" : updateToDo()
            Case "loadToDoComments" : loadToDoComments()
            Case "saveComment" : saveComment()
            Case "deleteToDo" : deleteToDo()

        End Select

    End Sub

    ''' <summary>
    ''' Returns the initial list setup for listID and the current userKey, serialized to a string
    ''' instead of being sent.
    ''' </summary>
    Protected Function getSetup() As String
        Dim lvf As New reportFilter
        Dim ds As ASObject = lvf.getInitList((userKey), listID)
        Return SerializeASObject(ds)
    End Function


    ''' <summary>
    ''' Passes the whole incoming request to Schedule.updateTaskAssignment and sends its result back
    ''' unchanged.
    ''' </summary>
    Private Sub MyTaskUpdate()
        Dim x As New GALTEVIO.Modules.Project.Schedule

        oResponse = x.updateTaskAssignment(oRequest)
        sendResponse()
    End Sub

    ''' <summary>
    ''' Saves a to-do activity from ActivityKey, ProjectKey, TaskKey, Subject, Notes and Completed.
    ''' User, assigned user, date and type are sent as null, and TaskCompleted and RootActivityKey
    ''' as 0.
    ''' </summary>
    Private Sub updateToDo()
        d.RemoveParameters()
        d.AddParameter("CompanyKey", companyKey)
        d.AddParameter("ActivityKey", parms("ActivityKey"))
        d.AddParameter("UserKey", DBNull.Value)
        d.AddParameter("ProjectKey", parms("ProjectKey"))
        d.AddParameter("TaskKey", parms("TaskKey"))
        d.AddParameter("AssignedUserKey", DBNull.Value)
        d.AddParameter("Subject", DBValue(parms("Subject")))
        d.AddParameter("Notes", DBValue(parms("Notes")))
        d.AddParameter("ActivityDate", DBNull.Value)
        d.AddParameter("Completed", OverrideBlank(parms("Completed"), 0, ""))
        d.AddParameter("TaskCompleted", 0)
        d.AddParameter("RootActivityKey", 0)
        d.AddParameter("ActivityTypeKey", DBNull.Value)
        d.ExecNonQuery("sptActivityUpdateToDo")

        ' The procedure's return value is read as the saved activity's key. It must be read after
        ' ExecNonQuery, and it is returned to the client and used for the notification.
        data("ActivityKey") = d.ReturnValue
        Dim Activity = New GALTEVIO.Modules.Project.ToDo
        ro.addParam("activityKey", data("ActivityKey"))
        Activity.sendEmailNotification(ro)

        sendResponse()
    End Sub

    ''' <summary>
    ''' Returns the comments for one to-do as the "comments" table.
    ''' </summary>
    Private Sub loadToDoComments()
        d.RemoveParameters()
        d.AddParameter("@ActivityKey", OverrideBlank(parms("ActivityKey")))
        addTable(d.ExecuteDataTable("sptActivityGetToDoComments"), "comments")
        sendResponse()
    End Sub

    Private Sub saveComment()
        Dim Activity = New GALTEVIO.Modules.Project.ToDo
        oResponse = Activity.Reply(oRequest)
        sendResponse()
    End Sub

    Private Sub deleteToDo()
        Dim Activity = New GALTEVIO.Modules.Project.ToDo
        oResponse = Activity.deleteThread(oRequest)
        sendResponse()
    End Sub

End Class


Public Class TimeEntry
    Inherits GALTEVIO.Framework.MobilePage

    Protected rv As DataRowView
    Protected listID As String = "TimeSheet"
    Protected mlTimerKey As Long
    Protected editStatus As ASObject
    Protected mlTimeSheetKey As Long, msReturnData As String = ""

    ''' <summary>
    ''' searchPage only calls loadSession and sends nothing. activeTimers keeps the sptTimerGetList
    ''' result on the page rather than sending it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If initRequest() = False Then Return
        Select Case methodName
            Case "searchPage"
                loadSession()
            Case "todaysTime" : getTodaysTime()
            Case "loadTimeSheet" : loadTimeSheet(True)
            Case "loadTimeEntry" : loadTimeEntry(True)
            Case "save"
                saveData()
            Case "delete" : deleteTimeEntry()
            Case "changeStatus" : changeStatus()
            Case "activeTimers"
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                dv = d.ExecuteDataView("sptTimerGetList")
        End Select
    End Sub

    ''' <summary>
    ''' With sendJSON False, this works only when methodName is "timeEdit" and returns the
    ''' serialized response. With TimeKey it loads that entry; otherwise it builds a new one with
    ''' defaults.
    ''' </summary>
    Protected Function loadTimeEntry(Optional sendJSON As Boolean = False) As String
        If sendJSON = False And methodName <> "timeEdit" Then Return ""
        Dim x As New GALTEVIO.Modules.Timesheet.Timesheet
        Dim sId As String
        Dim retVal As ASObject = New ASObject
        ' retVal is stored under "time" before it is filled, so the default values added later
        ' reach the response. An existing entry replaces it with the row's own object.
        data("time") = retVal
        loadSession()
        sId = OverrideBlank(parms("TimeKey"))
        If sId.Length > 0 Then
            dt = x.getTime(sId)
            If Not dt Is Nothing Then
                r = dt.Rows(0)
                data("time") = getASObjectFromDataRow(r)
                ' A blank TimeSheetKey on the entry is passed to getEditStatus as 0.
                data("editStatus") = x.getEditStatus((OverrideBlank(r.Item("TimeSheetKey"), 0, "")), s)
            Else
                ' Falls back to a new entry for the current user dated today when getTime returns
                ' nothing.
                retVal("UserKey") = userKey
                retVal("UserName") = s.UserName
                retVal("WorkDate") = Today
            End If
        Else
            Dim lTimeSheetKey = OverrideBlank(parms("TimeSheetKey"), 0, "")
            If lTimeSheetKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@TimeSheetKey", lTimeSheetKey)
                r = d.ExecuteDataRow("sptTimeSheetGet")

                ' The edit status is taken from the sheet row before checking whether the lookup
                ' found a sheet.
                data("editStatus") = x.getEditStatus(r, s)


                If d.Populated Then
                    retVal.item("TimeSheetKey") = r.Item("TimeSheetKey")
                    retVal.item("UserKey") = r.Item("UserKey")
                    retVal.item("UserName") = r.Item("UserName")

                    ' Defaults the work date to today only when today lies inside the sheet's
                    ' period. For a sheet running from day 1 to day 7, today on day 3 gives today;
                    ' today on day 9 gives day 1, the StartDate.
                    If Today >= r.Item("StartDate") And Today <= r.Item("EndDate") Then retVal.item("WorkDate") = Today Else retVal.item("WorkDate") = r.Item("StartDate")

                Else
                    retVal("UserKey") = userKey
                    retVal("UserName") = s.UserName
                    retVal("WorkDate") = Today

                End If
            Else
                retVal("UserKey") = userKey
                retVal("UserName") = s.UserName
                retVal("WorkDate") = Today
            End If
            ' Only new entries get project, task and service defaults; these come from the keys
            ' passed in the request.
            setDefaults(parms, retVal)
        End If
        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function

    ''' <summary>
    ''' Precedence is TaskUserKey, then TaskKey, then ProjectKey; only the first positive one is
    ''' looked up. newItem is changed in place, so the caller's object receives the values.
    ''' </summary>
    Public Sub setDefaults(parms As ASObject, ByRef newItem As ASObject)
        Dim lProjectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0, "")
        Dim lTaskKey As Long = OverrideBlank(parms.Item("TaskKey"), 0, "")
        Dim lTaskUserKey As Long = OverrideBlank(parms.Item("TaskUserKey"), 0, "")
        Dim lUserKey As Long = userKey

        ' A task assignment supplies service, task and project together, so the user lookup below
        ' is skipped.
        If lTaskUserKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", lTaskUserKey)
            r = d.ExecuteDataRow("sptTaskUserGet")
            newItem("ServiceKey") = r.Item("ServiceKey")
            newItem("ServiceDescription") = r.Item("ServiceDescription")
            newItem("TaskKey") = r.Item("TaskKey")
            newItem("TaskID") = r.Item("TaskID")
            newItem("TaskName") = r.Item("TaskName")
            newItem("ProjectKey") = r.Item("ProjectKey")
            newItem("ProjectNumber") = r.Item("ProjectNumber")
            newItem("ProjectName") = r.Item("ProjectName")

        Else
            If lTaskKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@TaskKey", lTaskKey)
                r = d.ExecuteDataRow("sptTaskGetFornewItem")
                newItem("TaskKey") = r.Item("TaskKey")
                newItem("TaskID") = r.Item("TaskID")
                newItem("TaskName") = r.Item("TaskName")
                newItem("ProjectKey") = r.Item("ProjectKey")
                newItem("ProjectNumber") = r.Item("ProjectNumber")
                newItem("ProjectName") = r.Item("ProjectName")

            ElseIf lProjectKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)
                r = d.ExecuteDataRow("sptProjectGet")
                newItem("ProjectKey") = r.Item("ProjectKey")
                newItem("ProjectNumber") = r.Item("ProjectNumber")
                newItem("ProjectName") = r.Item("ProjectName")
            End If
            'get user info
            If newItem("UserKey") > 0 Then
                r = f.GetUserRow(newItem("UserKey"))
                newItem("ServiceKey") = r.Item("ServiceKey")
                newItem("ServiceDescription") = r.Item("ServiceDescription")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects the save when EndTime is below StartTime. The error is sent without calling
    ''' updateTimeEntry.
    ''' </summary>
    Private Sub saveData()
        Dim x As New GALTEVIO.Modules.Timesheet.Timesheet

        If OverrideBlank(parms("EndTime"), 0, "") < OverrideBlank(parms("StartTime"), 0, "") Then
            appendError("End time cannot be less than start time", "", 0, "")
            sendResponse()
        Else
            ' The whole parms object goes as timeEntry; getKey True and an empty updateColumn are
            ' passed with it.
            ro.addParam("timesheetKey", parms("TimeSheetKey"))
            ro.addParam("getKey", True)
            ro.addParam("userKey", userKey)
            ro.addParam("updateColumn", "")
            ro.addParam("timeEntry", parms)
            oResponse = x.updateTimeEntry(ro)
            ' When TaskDone is 1, the task assignment is also updated from the original request.
            ' Its result is discarded, so the response stays the time-entry result.
            If parms("TaskDone") = 1 Then
                'mark task complete
                Dim x2 As New GALTEVIO.Modules.Project.Schedule
                x2.updateTaskAssignment(oRequest)
            End If
            sendResponse()
        End If

    End Sub

    Private Sub deleteTimeEntry()
        Dim x As New GALTEVIO.Modules.Timesheet.Timesheet
        ' Parameters are cleared before the keys are added, so earlier values are not passed to
        ' deleteTimeEntry.
        ro.clearParams()
        ro.addParam("timesheetKey", OverrideBlank(parms("TimeSheetKey"), 0, ""))
        ro.addParam("timeKey", OverrideBlank(parms("TimeKey")))
        oResponse = x.deleteTimeEntry(ro)
        sendResponse()
    End Sub

    Private Sub changeStatus()
        Dim x As New GALTEVIO.Modules.Timesheet.Timesheet
        ro.addParam("timesheetKey", parms("timeSheetKey"))
        ro.addParam("status", parms("status"))
        ro.addParam("comments", parms("comments"))
        ' The current user is recorded as the approver of the status change.
        ro.addParam("ApproverKey", userKey)
        oResponse = x.changeStatus(ro)
        sendResponse()
    End Sub
    Protected Function getSetup() As String
        Dim lvf As New reportFilter
        Dim ds As ASObject = lvf.getInitList((userKey), listID)

        Return SerializeASObject(ds)
    End Function

    ''' <summary>
    ''' Loads today's entries for the user, then looks up today's sheet without creating one
    ''' (CreateNewTimeSheet 0). Dates go as yyyyMMdd in the invariant culture, so the string does
    ''' not depend on server locale.
    ''' </summary>
    Private Sub getTodaysTime()
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("WorkDate", Now.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
        dv = d.ExecuteDataView("sptTimeGetUserForWorkDate")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Date", Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
        ' The output parameter must be declared before the call for its value to be read
        ' afterwards.
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
        d.AddParameter("@CreateNewTimeSheet", 0)
        d.ExecNonQuery("sptTimeSheetGetByDate")

        ' A positive return value means a sheet exists for the date; otherwise mlTimeSheetKey is
        ' reset to 0.
        If d.ReturnValue > 0 Then
            mlTimeSheetKey = d.GetParameterValue("@TimeSheetKey")
        Else
            mlTimeSheetKey = 0
        End If
    End Sub

    ''' <summary>
    ''' Like loadTimeEntry, this returns the serialized response only when methodName is "timesheet"
    ''' and sendJSON is False.
    ''' </summary>
    Protected Function loadTimeSheet(Optional sendJSON As Boolean = False) As String
        If sendJSON = False And methodName <> "timesheet" Then Return ""
        loadSession()
        mlTimeSheetKey = OverrideBlank(parms("TimeSheetKey"), 0, "")
        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", mlTimeSheetKey)
        row = d.ExecuteDataRow("sptTimeSheetGet")

        Dim x As New GALTEVIO.Modules.Timesheet.Timesheet
        editStatus = x.getEditStatus(row, s)

        Dim dt As DataTable = x.getTimesheetEntries(mlTimeSheetKey)

        ' The header's whole containing table is sent, not just the single row.
        data.Add("header", row.Table)
        data.Add("data", dt)
        data.Add("UserKey", userKey)
        data.Add("editStatus", editStatus)
        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function

End Class
