' Builds the task assignment email for one project. Page_Load reads the project, the flags and the
' task keys from io, and picks a heading that depends on ampmEmail. It then loads the project row
' and its dashboard link and fills dv from one of two notification stored procedures, chosen by
' servicesOnly. Finally it narrows dv to the given task keys and sorts it by PlanStart. The other
' functions fetch per-task assignments, attachments and allocated hours, or format assignment
' HTML. Each one that queries the shared d clears its parameters before binding its own.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class assignment_notification
    Inherits EmailBase

    Protected dvRow As Global.System.Data.DataRowView
    Protected dvAssigned As Global.System.Data.DataView
    Protected rowAssigned As Global.System.Data.DataRowView
    Protected dtAtt As Global.System.Data.DataTable
    Protected rowProject As ASObject
    Protected projectKey As Long
    Protected servicesOnly As Boolean
    Protected ampmEmail As Boolean
    Protected emailUserKey As Long
    Protected taskKeys As Array
    Protected projectLink As String = ""

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        ' emailUserKey is the key, or 0 when blank; getAssignedLink compares assigned users
        ' against it.
        emailUserKey = u.OverrideBlank(key, 0)
        projectKey = u.OverrideBlank(io("projectKey"), 0)
        servicesOnly = u.OverrideBlank(io("servicesOnly"), False)
        ampmEmail = u.OverrideBlank(io("ampmEmail"), False)
        ' taskKeys is kept as given: Nothing or an empty array means dv is not filtered by task.
        taskKeys = io("taskKeys")

        If ampmEmail Then
            emailHeading = "|42476|The following assignments have been assigned by |" & userName & "."
        Else
            emailHeading = "|42477|You have been given the following assignments by |" & userName & "."
        End If

        rowProject = u.getASObjectFromDataRow(f.GetProjectRow(projectKey))
        projectLink = appLink("projects.dashboard.dash", projectKey)

        ' Only the services-only procedure also binds @CompanyKey; both bind the project and the
        ' recipient user.
        If u.OverrideBlank(io("servicesOnly"), False) Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' The project key is bound with an explicit SqlDbType.Int, unlike the other
            ' parameters.
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            d.AddParameter("@UserKey", emailUserKey)
            dv = d.ExecuteDataView("sptTaskGetNotificationListServiceOnly")
        Else
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            d.AddParameter("@UserKey", emailUserKey)
            dv = d.ExecuteDataView("sptTaskGetNotificationList")
        End If

        Dim strFilter As String = ""

        If Not taskKeys Is Nothing Then
            If taskKeys.Length > 0 Then

                If strFilter.Length > 0 Then
                    strFilter &= " and TaskKey IN ("
                Else
                    strFilter &= "TaskKey IN ("
                End If

                ' A comma follows every element except the last, so keys 12, 15, 40 give "TaskKey
                ' IN (12,15,40)".
                For i As Integer = 0 To taskKeys.Length - 1

                    strFilter &= taskKeys(i)

                    If i < taskKeys.Length - 1 Then
                        strFilter &= ","
                    End If

                Next

                strFilter &= ")"

            End If
        End If


        ' An empty filter string leaves every row of dv visible; rows are then ordered by
        ' PlanStart ascending.
        dv.RowFilter = strFilter
        dv.Sort = "PlanStart"
    End Sub

    ''' <summary>
    ''' Binds the entity type "Task" and the task key to the attachment list procedure and returns
    ''' the whole result table.
    ''' </summary>
    Protected Function getAttachments(ByVal taskKey As Long) As DataTable
        'Return all attachments for this task
        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", "Task")
        d.AddParameter("@EntityKey", taskKey)
        getAttachments = d.ExecuteDataTable("sptAttachmentGetEntityList")
    End Function

    Protected Function getAssignedLink(ByVal rAssigned As DataRowView, ByVal taskKey As Long) As String
        ' The user, task user and name come from the rowAssigned field; a null key becomes 0.
        Dim assignedUserKey As Long = u.OverrideNull(rowAssigned("UserKey"), 0)
        Dim assignedTaskUserKey As Long = u.OverrideNull(rowAssigned("TaskUserKey"), 0)
        d.RemoveParameters()
        d.AddParameter("@taskKey", taskKey)
        d.AddParameter("@assignedUserKey", assignedUserKey)
        d.AddParameter("@assignedTaskUserKey", assignedTaskUserKey)
        Dim sql As String = "select Hours from tTaskUser where TaskKey = @taskKey and UserKey = @assignedUserKey and TaskUserKey = @assignedTaskUserKey"
        ' Hours must match on task, user and task user key together; a null or missing result
        ' becomes 0.0.
        Dim hoursAllocated As Double = u.OverrideNull(d.ExecScalar(CommandType.Text, sql), 0.0, 3S)
        Dim value As String = u.OverrideNull(rowAssigned("UserName")) & " - Hours Allocated: " & hoursAllocated
        ' Only the recipient's own assignment gets a view link, e.g. emailUserKey 7 and UserKey 7
        ' link to projects.production.assignment for that TaskUserKey; other users get just line
        ' breaks.
        If assignedUserKey = emailUserKey Then
            value &= "<br><a href='" & appLink("projects.production.assignment", u.OverrideNull(rowAssigned("TaskUserKey"), 0)) & "'>|36500|Click here to view your assignment|</a><br><br>"
        Else
            value &= "<br><br>"
        End If
        Return value
    End Function

    ''' <summary>
    ''' Returns every task-user row for the task as a DataView, which the shared d fills after
    ''' clearing its parameters.
    ''' </summary>
    Protected Function getTaskAssignments(ByVal taskKey As Long) As DataView
        d.RemoveParameters()
        d.AddParameter("@TaskKey", taskKey)
        getTaskAssignments = d.ExecuteDataView("sptTaskUserGetListForTask")
    End Function

    ''' <summary>The width of the markup's task table and the field of one of its rows (dv's), as the data holds it.</summary>
    Protected Report_Width As String = "100%"
    ''' <summary>
    ''' Returns the raw field value, DBNull included, with no override applied.
    ''' </summary>
    Protected Function dvw(ByVal rowView As DataRowView, ByVal fieldName As String) As Object
        Return rowView(fieldName)
    End Function

    ''' <summary>The row and cell colours the markup's task table alternates between.</summary>
    Protected Class htmlColors
        Public ReadOnly Normal_Row_Color As String = "#FFFFFF"
        Public ReadOnly Alternating_Row_Color As String = "#F2F2F2"
        Public ReadOnly Cell_Highlight_Normal As String = "#FFFFFF"
        Public ReadOnly Cell_Highlight_Alternative As String = "#E8E8E8"
    End Class

    Protected Function getServicesOnlyLink(ByVal dataRow As ASObject) As String
        ' Unlike getAssignedLink, reads from an ASObject, runs no query and always adds the view
        ' link; blank hours become 0.0.
        Dim hoursAllocated As Double = u.OverrideBlank(dataRow("Hours"), 0.0, "", 2S)
        Dim value As String = u.OverrideBlank(dataRow("ServiceDescription")) & " - Hours Allocated: " & hoursAllocated
        value &= "<br><a href='" & appLink("projects.production.assignment", u.OverrideNull(dataRow("TaskUserKey"), 0)) & "'>|36501|Click here to view the assignment|</a><br><br>"
        Return value
    End Function

End Class
End Namespace
