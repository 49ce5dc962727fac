' Handles remote schedule requests: every public function first calls initRequest and returns the
' current response unchanged if that fails, then reads inputs from parms and writes results into
' response or data before returning setResponse. The data object d is shared by these methods, so
' each command clears its parameters before adding its own. Cross-project checks and queueing go
' through one lazily created CrossProjectPreds instance. A nested helper class groups a request, a
' schedule and a loaded ScheduleMgr so that tasks can be loaded once and saved later.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports MELVOTRO.Schedule
Imports MELVOTRO.RemoteObjectValueObjects
Imports com.TheSilentGroup.Fluorine

Imports MELVOTRO

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation


#Region "Private Classes"
    ''' <summary>
    ''' Building an instance loads the project's views and tasks right away, so saveScheduleMgr must
    ''' be called only after the constructor has run.
    ''' </summary>
    Private Class CopyRequestObjects
        Public ro As RemoteObjectRequest
        Public sched As Schedule
        Public taskMap As New ASObject
        Public timeZoneIndex As Long
        Public projectKey As Long

        Public oScheduleMgr As New ScheduleMgr

        Public Sub New(companyKey As Long, userKey As Long, projectKey As Long, timeZoneIndex As Long)
            ro = New RemoteObjectRequest(companyKey, userKey)
            sched = New Schedule
            Me.timeZoneIndex = timeZoneIndex
            Me.projectKey = projectKey
            oScheduleMgr.LoadViews(projectKey)
            ' CBool turns any nonzero project key into True and a key of 0 into False.
            oScheduleMgr.LoadTasks(CBool(projectKey), False)
        End Sub

        Public Sub saveScheduleMgr()
            oScheduleMgr.SchedulingUpdateTasks(projectKey)
        End Sub

    End Class

#End Region

#Region "Todos"

    ''' <summary>
    ''' Updates display order, status and completion for many activities in one batch, with one
    ''' UPDATE statement for each item.
    ''' </summary>
    Function updateTodoDisplayOrders(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim items As Array = parms("item")
        Dim sql As String = ""

        For Each item As ASObject In items
            ' Each statement is limited to the caller's company through the single @CompanyKey
            ' parameter that every statement in the batch shares.
            sql = sql & "  UPDATE tActivity set DisplayOrder = " & OverrideBlank(item("DisplayOrder"), 0L, "") & ", ActivityStatusKey = " & OverrideBlank(item("ActivityStatusKey"), 0L, "") & ", Completed = " & OverrideBlank(item("Completed"), 0L, "") & " WHERE ActivityKey = " & OverrideBlank(item("ActivityKey"), 0L, "") & " AND CompanyKey = @CompanyKey" & vbCrLf
        Next

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.ExecNonQuery(CommandType.Text, sql, True)

        Return setResponse()
    End Function

#End Region

#Region "Cross Project"


    ''' <summary>
    ''' The instance is created on first access and then reused by every later cross-project call on
    ''' this Schedule.
    ''' </summary>
    Private ReadOnly Property xPP As CrossProjectPreds
        Get
            If _xPP Is Nothing Then _xPP = New CrossProjectPreds
            Return _xPP
        End Get
    End Property

    Function validateCrossProject(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        ' The task check and the circular-dependency check run independently, and each result goes
        ' into its own response field.
        response("validateTaskResponse") = xPP.validateTask(OverrideBlank(parms("predTaskKey"), 0L, ""))
        response("checkResponse") = xPP.checkForCircular(OverrideBlank(parms("currentProjectKey"), 0L, ""), OverrideBlank(parms("predProjectKey"), 0L, ""))

        Return setResponse()
    End Function

    Function addToCrossProjectQueueIfNecessary(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        ' Unwraps the project key from the request and calls the private overload, which passes
        ' False as the second argument to addProjectIfNecessary.
        addToCrossProjectQueueIfNecessary(OverrideBlank(parms("projectKey"), 0L, ""))

        Return setResponse()
    End Function

    Private Sub addToQueue(projectKey As Long, Optional forceToBottom As Boolean = False, Optional scheduleLock As Boolean = True)
        xPP.addToQueue(projectKey, forceToBottom, scheduleLock)
    End Sub

    Private Sub addToCrossProjectQueueIfNecessary(projectKey As Long)
        xPP.addProjectIfNecessary(projectKey, False)
    End Sub

    Private Function isInCrossProjectQueue(projectKey As Long) As CrossProjectQueueResponse
        Return xPP.isProjectInQueue(projectKey)
    End Function

#End Region


#Region "EW APIs"

    ''' <summary>
    ''' Returns retainer and estimate flags from the project row, plus the project's task users;
    ''' when no row is found, every flag and the estimate key stay 0.
    ''' </summary>
    Function getEstimateStatus(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0L, "")
        Dim retainer As Long = 0
        Dim hasApprovedEstimates As Long = 0
        Dim hasEstimates As Long = 0
        Dim maxEstimateKey As Long = 0

        Dim dr As DataRow = GetProjectRow(projectKey)
        If dr IsNot Nothing Then
            retainer = OverrideNull(dr("Retainer"), 0L)
            hasApprovedEstimates = OverrideNull(dr("HasApprovedEstimates"), 0L)
            hasEstimates = OverrideNull(dr("HasEstimates"), 0L)
            maxEstimateKey = OverrideNull(dr("MaxEstimateKey"), 0L)
        End If

        data("isRetainer") = retainer
        data("hasApprovedEstimates") = hasApprovedEstimates
        data("hasEstimates") = hasEstimates
        data("estimateKey") = maxEstimateKey

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)

        ' @ProjectKey is the only parameter on d when the stored procedure runs.
        addTable(d.ExecuteDataTable("spProjectLoadTaskUsers"), "projectTaskUserData", "")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reassigns tasks from the schedule for an unapproved estimate, but only on retainer or
    ''' planning projects.
    ''' </summary>
    Function updateEstimateAfterSave(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0L, "")
        Dim retainer As Long
        Dim planningProject As Long
        Dim estimateKey As Long

        d.RemoveParameters(False)
        Dim sql As String = "select isnull(p.Retainer, 0) as Retainer, p.PlanningProject, e.EstimateKey from vEstimateApproved e "
        sql &= " inner join tProject p (nolock) on e.ProjectKey = p.ProjectKey "
        sql &= " where e.Approved = 0 and p.ProjectKey = " & projectKey

        ' If the query finds no matching estimate, dr is Nothing and the function returns without
        ' changing anything.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

        If dr IsNot Nothing Then
            retainer = OverrideNull(dr("Retainer"), 0L)
            planningProject = OverrideNull(dr("PlanningProject"), 0L)
            estimateKey = OverrideNull(dr("EstimateKey"), 0L)

            ' Example: Retainer 0, PlanningProject 1 and EstimateKey 42 run the procedure;
            ' Retainer 1 with EstimateKey 0 does not.
            If (retainer = 1 Or planningProject = 1) And estimateKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(projectKey, 0L), 0, 0)
                d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                d.AddParameter("@UsePermanentTables", SqlDbType.Int, 16, 1, 0, 0)

                d.ExecNonQuery("sptTaskAssignFromScheduleTemp")
            End If
        End If

        Return setResponse()

    End Function

#End Region

End Class

End Namespace
