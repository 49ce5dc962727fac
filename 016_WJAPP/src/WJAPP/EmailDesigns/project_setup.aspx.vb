' Builds a project status change email. Page_Load reads the status keys and billing flag from the
' request input, fetches the old and new status names, then calls GetList for the project's tasks.
' GetList fills three data views and rolls summary task dates up. The markup then calls
' formatTask, getAssigned and getPredecessors for each task row; the last two depend on
' hasAssigned and hasPred set by GetList, so GetList must run first.
Imports GALTEVIO.Framework.Utilities

Namespace WJAPP.EmailDesigns
Public Class project_setup
    Inherits EmailBase

    Protected billingStatusUpdated As Boolean = False
    Protected projectKey, oldStatusKey, newStatusKey As Long
    Protected projectLink As String = ""
    Protected oldStatus As String = ""
    Protected newStatus As String = ""

    'Task dataviews
    Protected dvTasks, dvPred, dvAssign As DataView
    ''' <summary>
    ''' Each is set from d.Populated after its own query; when False the matching view is never
    ''' filtered and the lookup returns an empty string.
    ''' </summary>
    Protected hasAssigned, hasPred As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

        projectKey = key
        billingStatusUpdated = u.OverrideBlank(io("billingStatusUpdated"), False)
        oldStatusKey = u.OverrideBlank(io("oldStatusKey"), 0)
        newStatusKey = u.OverrideBlank(io("newStatusKey"), 0)

        ' The billing flag picks the heading, and the same flag is passed to the status query as a
        ' database boolean.
        If billingStatusUpdated Then
            emailHeading = "The billing status of the following project has been updated"
        Else
            emailHeading = "The project status of the following project has been updated"
        End If

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@OldStatusKey", oldStatusKey)
        d.AddParameter("@NewStatusKey", newStatusKey)
        d.AddParameter("@BillingStatusUpdated", u.DBBoolValue(billingStatusUpdated))
        row = d.ExecuteASObject("sptProjectGetStatusChangeValues")
        ' The status names below are read from row, so the empty case calls responseEnd before
        ' those reads.
        If row Is Nothing Then responseEnd()

        projectLink = appLink("projects.dashboard.dash", projectKey)
        oldStatus = u.OverrideBlank(row("OldStatus"))
        newStatus = u.OverrideBlank(row("NewStatus"))

        GetList()

    End Sub
#Region "Populate Lists"

    Private Sub GetList()

        d.RemoveParameters()
        ' Parameters are not cleared between the three queries, so all of them run with this one
        ' @ProjectKey.
        d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        dvTasks = d.ExecuteDataView("sptTaskGetList")

        'Get predecessors for all the tasks
        dvPred = d.ExecuteDataView("sptTaskGetProjectPredecessorList")
        hasPred = d.Populated

        dvAssign = d.ExecuteDataView("sptTaskGetProjectAssignedList")
        hasAssigned = d.Populated

        'Perform the rollups
        'NOTE: this impacts sort order
        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "PlanStart", DateDirection.Downstream)
        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "PlanComplete", DateDirection.Upstream)

        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "ActStart", DateDirection.Downstream)
        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "ActComplete", DateDirection.Upstream)

        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "BaseStart", DateDirection.Downstream)
        u.RollupDates(dvTasks, "TaskKey", "SummaryTaskKey", "BaseComplete", DateDirection.Upstream)

    End Sub

#End Region

#Region "Formatting"

    ''' <summary>
    ''' Indents each task by ten pixels per TaskLevel, so level 2 gives margin-left:20px, followed
    ''' by TaskID and TaskName joined by a dash.
    ''' </summary>
    Protected Function formatTask(ByVal row As DataRow) As String

        If row("TaskType") = 1 Then
            Return ("<div style=""margin-left:" & (10 * u.OverrideNull(row("TaskLevel"), 0)) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & "</div>")
        Else
            Return ("<div style=""margin-left:" & (10 * u.OverrideNull(row("TaskLevel"), 0)) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & "</div>")
        End If

    End Function

    ''' <summary>
    ''' Joins the Initials of the task's assignments by adding a comma after each and then dropping
    ''' the last character: AB and CD give "AB,CD," and then "AB,CD". The RowFilter stays set on
    ''' dvAssign after the call.
    ''' </summary>
    Protected Function getAssigned(ByVal taskKey As String) As String

        If hasAssigned Then
            Dim rows As System.Data.DataRowView
            Dim s As String = Nothing

            dvAssign.RowFilter = "TaskKey = " & taskKey

            For Each rows In dvAssign
                s = s & rows("Initials")
                s &= ","
            Next

            If Len(s) > 0 Then
                Return Left(s, Len(s) - 1)
            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Builds the same comma list from predecessor TaskIDs, adding the lag in brackets only when it
    ''' is positive: TaskID 3 with lag 2 and TaskID 5 with lag 0 give 3(2),5.
    ''' </summary>
    Protected Function getPredecessors(ByVal taskKey As String) As String

        If hasPred Then
            Dim rows As DataRowView
            Dim strPred As String = ""

            dvPred.RowFilter = "TaskKey = " & taskKey

            For Each rows In dvPred
                strPred = strPred & u.OverrideNull(rows("TaskID"), "")

                If rows("Lag") > 0 Then
                    strPred = strPred & "(" & rows("Lag") & ")"
                End If

                strPred &= ","
            Next

            If Len(strPred) > 0 Then
                Return Left(strPred, Len(strPred) - 1)
            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

#End Region

End Class
End Namespace
