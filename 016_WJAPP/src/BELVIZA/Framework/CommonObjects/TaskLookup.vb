' Answers a task-tree lookup request by adding a table named "table" to the response. A zero or
' blank EntityKey means a project key is resolved first: it is taken straight from ProjectNumber
' when UsingProjectKey is set, and otherwise looked up with sptProjectValidNumberRow.
' taskLookupByProject then fetches that project's tree. A nonzero EntityKey runs
' sptEstimateTaskTempGetTreeLookup instead. All work depends on initRequest returning True.
Imports System.Web
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects

    Public Class TaskLookup
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Function taskTreeLookup(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            Dim projectKey As Long
            Dim drProject As DataRow
            If initRequest(request, True, False) Then

                If u.OverrideBlank(parms("EntityKey"), 0L, "") = 0L Then
                    ' When this flag is set, ProjectNumber already holds the key.
                    If u.OverrideBlank(parms("UsingProjectKey"), False, "") Then
                        projectKey = u.OverrideBlank(parms("ProjectNumber"), 0L, "")
                    Else
                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", companyKey, 0, 0)
                        d.AddParameter("@ProjectNumber", u.OverrideBlank(parms("ProjectNumber")), 0, 0)
                        d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0L, ""), 0, 0)

                        drProject = d.ExecuteDataRow("sptProjectValidNumberRow")
                        If d.Populated Then
                            projectKey = u.OverrideNull(drProject("ProjectKey"), 0L)
                        Else
                            ' A failed lookup leaves projectKey at 0, so the task query below is
                            ' skipped.
                            appendError("-1", "row", "", "")
                        End If
                    End If
                    ' Zero or negative keys skip the task query entirely.
                    If projectKey > 0 Then
                        dt = taskLookupByProject(projectKey, u.OverrideBlank(parms("UserKey"), 0L, ""))
                        If d.Populated Then
                            Me.addTable(dt, "table", "")
                        End If
                    End If

                Else
                    ' Parameters are cleared first so none carry over from earlier calls.
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", parms("Entity"), 0, 0)
                    d.AddParameter("@EntityKey", parms("EntityKey"), 0, 0)
                    dt = d.ExecuteDataTable("sptEstimateTaskTempGetTreeLookup")
                    If d.Populated Then
                        Me.addTable(dt, "table", "")
                    End If
                End If
                Me.setEndTime()
            End If
            Return response
        End Function

        Public Function taskLookupByProject(projectKey As Long, UserKey As Long) As DataTable
            Dim dtTask As DataTable
            ' Clearing is needed because callers may have added project-lookup parameters.
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@UserKey", UserKey, 0, 0)
            ' The EXEC text concatenates the two keys, e.g. ProjectKey 12 and UserKey 5 give
            ' "@ProjectKey = 12, @UserKey = 5".
            u.AddLookupRunSql(data, parms, "EXEC sptTaskGetTreeLookup @ProjectKey = " & projectKey & ", @UserKey = " & UserKey, True)

            dtTask = d.ExecuteDataTable("sptTaskGetTreeLookup")
            Return dtTask
        End Function

    End Class

End Namespace
