' Builds the email for one task assignment, whose TaskUserKey is key. Page_Load loads the task
' users for io's taskKey, limited through a #uKeys temp table to the comma-separated userKeys when
' given. It filters them to the row whose TaskUserKey equals key, then takes that row's project
' link and the task's attachments. AutoCloseConnection stays False until the end so the temp table
' persists across the separate commands on one connection.
Namespace WJAPP.EmailDesigns
Public Class assignment_notification_complete
    Inherits EmailBase

    Protected dvAssigned As Global.System.Data.DataView
    Protected rowAssigned As Global.System.Data.DataRowView
    Protected dtAtt As Global.System.Data.DataTable
    Protected projectLink As String = ""

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        Dim sql As String
        Dim taskKey As Long = u.OverrideBlank(io("taskKey"), 0)
        Dim userKeys As String = u.OverrideBlank(io("userKeys"))

        d.AutoCloseConnection = False

        ' Splitting an empty string still yields one empty element, which is inserted as 0; "4,9"
        ' inserts 4 and 9.
        Dim uKeys As Array = userKeys.Split(",")

        sql = "CREATE TABLE #uKeys (" _
            & "UserKey int NULL" _
            & ")"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql, True)

        For Each userKey In uKeys
            d.RemoveParameters()
            d.AddParameter("@userKey", u.OverrideBlank(userKey, 0))
            sql = " INSERT #uKeys (UserKey) VALUES (@userKey)"
            d.ExecNonQuery(CommandType.Text, sql, True)
        Next

        d.RemoveParameters()
        d.AddParameter("@taskKey", taskKey)
        ' The temp-table join is used only for a non-empty list other than "0"; otherwise every
        ' user on the task is returned.
        If userKeys.Length > 0 And userKeys <> "0" Then
            sql = "SELECT * FROM vTaskUser (NOLOCK)"
            sql &= " INNER JOIN #uKeys ON vTaskUser.UserKey = #uKeys.UserKey"
            sql &= " WHERE TaskKey = @taskKey"
            sql &= " ORDER BY FirstName"
        Else
            sql = "SELECT * FROM vTaskUser (NOLOCK) WHERE TaskKey = @taskKey ORDER BY FirstName"
        End If
        dvAssigned = d.ExecuteDataView(CommandType.Text, sql)
        If Not d.Populated Then Call responseEnd()
        ' key is matched against TaskUserKey, so at most the intended assignment remains at index
        ' 0.
        dvAssigned.RowFilter = "TaskUserKey = " & key
        If dvAssigned.Count > 0 Then
            row = u.getASObjectFromDataRow(dvAssigned(0).Row)

            Dim projectKey = u.OverrideBlank(row("ProjectKey"), 0)
            projectLink = appLink("projects.dashboard.dash", projectKey)

            'Return all attachments for this task
            d.RemoveParameters()
            d.AddParameter("@AssociatedEntity", "Task")
            d.AddParameter("@EntityKey", taskKey)
            dtAtt = d.ExecuteDataTable("sptAttachmentGetEntityList")
        End If
        ' row stays Nothing when no task user matched key, and the response is then ended.
        If row Is Nothing Then
            Call responseEnd()
        End If

        d.AutoCloseConnection = True
    End Sub

    Protected Function getAssignedLink(ByVal rAssigned As DataRowView, ByVal taskKey As Long) As String
        ' Both arguments are ignored; the link always points at the assignment in key.
        Return "<a href='" & appLink("projects.production.assignment", key) & "'>|36505|Click here to view your assignment|</a><br><br>"
    End Function


End Class
End Namespace
