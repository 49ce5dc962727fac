' Returns a task tree to a remote client as a table named "table", for either a project or an
' estimate entity. The EntityKey parameter chooses the source.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Functions

Public Class TaskLookup : Inherits GALTEVIO.Framework.RemoteObjectHandler

    'Gets all tasks for a Project
    Public Function taskTreeLookup(ByVal request As ASObject) As ASObject

        Dim lProjectKey As Long

        If Not initRequest(request, True, False) Then Return response

        ' A zero EntityKey means a project lookup. If UsingProjectKey is set, the ProjectNumber
        ' value is taken as the project key itself; otherwise the number is resolved through
        ' sptProjectValidNumberRow for the company and the user.
        If u.OverrideBlank(parms.Item("EntityKey"), 0L, "") = 0 Then   'Lookup by ProjectKey or ProjectNumber
            If u.OverrideBlank(parms.Item("UsingProjectKey"), False, "") Then
                lProjectKey = u.OverrideBlank(parms.Item("ProjectNumber"), 0L, "")
            Else
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ProjectNumber", u.OverrideBlank(parms.Item("ProjectNumber")), 0, 0)
                d.AddParameter("@UserKey", u.OverrideBlank(parms.Item("UserKey"), 0L, ""), 0, 0)      'Check User Product Rights
                Dim dr As DataRow = d.ExecuteDataRow("sptProjectValidNumberRow")
                If d.Populated Then
                    lProjectKey = u.OverrideNull(dr.Item("ProjectKey"), 0L)
                Else
                    ' With no matching row the project key stays 0, so the task query below is
                    ' skipped and only the error goes back.
                    appendError("Invalid Project Number", "row", "", "")
                End If
            End If
            If lProjectKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
                d.AddParameter("@UserKey", u.OverrideBlank(parms.Item("UserKey"), 0L, ""), 0, 0)
                dt = d.ExecuteDataTable("sptTaskGetTreeLookup")
                If d.Populated Then
                    addTable(dt, "table", "")
                End If
            End If
        Else
            ' A nonzero EntityKey reads the estimate task tree for Entity and EntityKey instead.
            d.RemoveParameters(False)
            d.AddParameter("@Entity", parms.Item("Entity"), 0, 0)
            d.AddParameter("@EntityKey", parms.Item("EntityKey"), 0, 0)
            dt = d.ExecuteDataTable("sptEstimateTaskTempGetTreeLookup")
            If d.Populated Then
                addTable(dt, "table", "")
            End If

        End If

        ' The response is returned directly, without going through setResponse.
        Me.setEndTime()

        Return response
    End Function


End Class
