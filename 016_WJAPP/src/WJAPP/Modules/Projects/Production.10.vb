' Remote service methods on the Production class that delete to-dos and emails, list, link and
' unlink projects tied to a planning project, and search for projects that could be linked. Each
' public method first calls initRequest and returns its prepared response if that fails, then
' reads inputs from parms and, in most methods, checks access with checkAccess. Every database
' call goes through the shared d object: parameters are cleared with removeParameters and rebuilt
' before each stored procedure or query, so values from the previous call are not reused. Results
' are placed in data or added with addTable, and events are recorded through f.LogEvent.
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.ApplicationBase
Imports GALTEVIO.Framework.DB
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
    ''' <summary>
    ''' Production module remote services
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class Production
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Misc Utility"

        ''' <summary>
        ''' Named codes for the source of a markup value; the numbers are given explicitly, so each
        ''' name always maps to the same integer.
        ''' </summary>
        Enum MarkupFromName
            Client = 1
            Project = 2
            Item = 3
            ItemRateSheet = 4
            Task = 5
        End Enum

        ''' <summary>
        ''' The values are explicit and not consecutive (2–6, then 9 and 10), so casting an integer
        ''' such as 7 to this enum yields a value with no name.
        ''' </summary>
        Enum LaborRateFrom
            Project = 2
            ProjectUser = 3
            Service = 4
            ServiceRateSheet = 5
            Task = 6
            BillingTitle = 9
            BillingTitleRateSheet = 10
        End Enum

#End Region

        ''' <summary>
        ''' Deletes todo
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks></remarks>
        Public Function deleteToDo(ByVal request As ASObject) As ASObject
            If initRequest(request) = False Then Return response
            Dim w As GALTEVIO.Framework.DBSession = New DBSession()
            w.Load("user", userKey, False)

            ' A missing or blank ActivityKey becomes 0, and that 0 is what checkAccess receives.
            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)
            If checkAccess("tActivity", activityKey, "", True) = False Then
                Return setResponseAccessDenied()
            End If

            d.removeParameters()
            d.addParameter("@ActivityKey", activityKey)
            Dim canDelete As Boolean
            ' [ sptActivityGetToDoDetailPlat ]    (
            '	@ActivityKey int
            '	, @ArchivalAction Nvarchar(10) = ''''
            Dim toDoData As DataSet = d.ExecuteDataSet("sptActivityGetToDoDetailPlat")
            ' Converts the first table of the to-do detail result into an ASObject, whose
            ' originator and assignee fields drive the rights decision below.
            Dim actData As ASObject = u.getASObjectFromDataRow(toDoData.Tables(0))

            ' The caller needs only prjDeleteToDos when they created the to-do, are assigned to
            ' it, or it is unassigned (AssignedUserKey 0); otherwise they also need
            ' prjEditOtherToDos. Missing keys default to -1, so a missing assignee is not treated
            ' as unassigned. Example: userKey 7, originator 3, assignee 0 takes the first branch.
            If (u.OverrideBlank(actData("OriginatorUserKey"), -1) = userKey) Or (u.OverrideBlank(actData("AssignedUserKey"), -1) = userKey) Or (u.OverrideBlank(actData("AssignedUserKey"), -1) = 0) Then
                If hasRight("prjDeleteToDos") = True Then
                    canDelete = True
                Else
                    canDelete = False
                End If
            Else
                If (hasRight("prjDeleteToDos") = True) And (hasRight("prjEditOtherToDos") = True) Then
                    canDelete = True
                Else
                    canDelete = False
                End If
            End If


            ' The links, the project number and the subject used in the log text are all read
            ' while the activity still exists, before sptActivityDelete runs.
            If canDelete Then
                ' this should delete this record and decedents
                Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
                Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)
                Dim projectNumber As String = ""
                Dim links As DataTable
                d.removeParameters()
                d.addParameter("@ActivityKey", activityKey)
                links = d.ExecuteDataTable("sptActivityGetLinks")
                ' projectNumber stays an empty string when no ProjectKey is supplied, and that
                ' empty value is written to the log.
                If projectKey > 0 Then projectNumber = f.GetProjectNumber(projectKey)
                ' A positive TaskKey logs the event as a task to-do; otherwise it is logged as a
                ' project-level to-do with different wording.
                If taskKey > 0 Then
                    f.LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", 0, "To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", projectNumber, "", 0)
                Else
                    f.LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", 0, "Project To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", projectNumber, "", 0)
                End If

                d.removeParameters()
                d.addParameter("@ActivityKey", activityKey)
                d.ExecNonQuery("sptActivityDelete")
                ' Attachments stored against tActivity and this key are removed after the activity
                ' record itself.
                f.DeleteAttachments("tActivity", activityKey, companyKey, userKey)
                ' ReSharper disable once InconsistentNaming
                Dim ao As New GALTEVIO.Framework.ActivityBase
                ao.userKey = Me.userKey
                ao.companyKey = Me.companyKey
                ' Receives the link table captured before the delete, together with the same user
                ' and company keys as this request.
                ao.updateLatestByLinks(links)
                data.Add("ActivityKey", activityKey)
                data.Add("deleted", True)
            Else
                ' A denied delete still returns the ActivityKey, together with deleted = False and
                ' an appended error. The unmodified response is returned instead of calling
                ' setResponse.
                data.Add("deleted", False)
                data.Add("ActivityKey", activityKey)
                Me.appendError("Insufficient Rights: Cannot Delete This Todo", "row")
            End If

            Return response
        End Function

        ''' <summary>
        ''' Deletes email
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks></remarks>
        Public Function deleteEmail(ByVal request As ASObject) As ASObject
            ' The email is removed through sptActivityEmailUpdate with Action "delete". The lead
            ' and original-user parameters are passed as 0. No rights check beyond checkAccess and
            ' no event logging happen here.
            If initRequest(request, True, False) = False Then Return response
            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)
            If checkAccess("tActivity", activityKey, "", True, False) = False Then Return setResponseAccessDenied()

            d.removeParameters()
            d.addParameter("@ActivityKey", activityKey)
            d.addParameter("@UserKey", userKey)
            d.addParameter("@UserLeadKey", 0)
            d.addParameter("@Action", "delete")
            d.addParameter("@OriginalUser", 0)
            d.ExecNonQuery("sptActivityEmailUpdate")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Gets projects that are linked to the provided PlanningProject
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks></remarks>
        Public Function getLinkedProjects(request As ASObject) As ASObject

            If initRequest(request) = False Then Return response

            ' Access to the project is checked before any project data is read.
            If checkAccess("tProject", CLng(parms("ProjectKey"))) = False Then Return setResponseAccessDenied()

            packageSetup(data, "", "prjInfo", "DefaultAutoIDTask,RequirePlanningProjectClientMatch")

            d.removeParameters()
            d.addParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0L))
            ' The project's own record is returned under "project", next to the linked lists added
            ' below.
            data("project") = d.ExecuteASObject("sptProjectGet")

            d.removeParameters()
            d.addParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0L))
            d.addParameter("@IncludeTemplateList", 1)
            ' [ sptProjectGetLinkedProjects ]    (
            '	@ProjectKey int ,
            '	@IncludeTemplateList bit = 1
            ' )
            Dim foundProjects As DataSet
            ' With @IncludeTemplateList set to 1, the result is read as two tables: the first
            ' becomes "projects" and the second "templates" in the response.
            foundProjects = d.ExecuteDataSet("sptProjectGetLinkedProjects")
            addTable(foundProjects.Tables(0), "projects")
            addTable(foundProjects.Tables(1), "templates")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Removes links from selected projects
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks>Links to the provided PlanningProject</remarks>
        Public Function removeLinkedProjects(request As ASObject) As ASObject
            Dim linkedProjectKey As Long
            Dim linkedProjectNumber As String = ""

            If initRequest(request) = False Then Return response

            Dim planningProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
            ' OrElse short-circuits, so a key of 0 or less is answered with access denied without
            ' calling checkAccess.
            If planningProjectKey <= 0 OrElse checkAccess("tProject", planningProjectKey) = False Then Return setResponseAccessDenied()

            ' projectNumber
            Dim planningProjectNumber As String = u.OverrideBlank(parms("ProjectNumber"))

            ' selectedProjects array with ProjectKey and ProjectNumber
            Dim selectedProjects As Array = parms("selectedProjects")

            ' Each entry of selectedProjects is read by name for ProjectKey and ProjectNumber. The
            ' number is used only in the log text.
            For i = 0 To selectedProjects.Length - 1
                linkedProjectKey = u.OverrideBlank(selectedProjects(i)("ProjectKey"), 0)
                linkedProjectNumber = u.OverrideBlank(selectedProjects(i)("ProjectNumber"))
                ' Entries with a bad key or without access are skipped silently; the loop goes on
                ' and the response still succeeds.
                If linkedProjectKey <= 0 OrElse checkAccess("tProject", linkedProjectKey) = False Then Continue For

                d.removeParameters()
                d.addParameter("@PlanningProjectKey", planningProjectKey)
                d.addParameter("@ProjectKey", linkedProjectKey)
                d.addParameter("@Action", "unlink")
                d.addParameter("@CompanyKey", companyKey)
                ' The last argument lets d.ReturnValue be read on the next line to tell whether
                ' the unlink worked.
                d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectLinkPlanningProject", True)
                ' Only a non-negative return code is logged. Two events are written, one against
                ' each project, so the change shows in both histories. Negative codes are neither
                ' logged nor reported.
                If d.ReturnValue >= 0 Then
                    f.LogEvent(companyKey, userKey, "Project", linkedProjectKey, "Project Updated", 0, "Project " & linkedProjectNumber & " was unlinked from the planning project " & planningProjectNumber, linkedProjectNumber, "", linkedProjectKey)
                    f.LogEvent(companyKey, userKey, "Project", planningProjectKey, "Project Updated", 0, "Planning Project " & planningProjectNumber & " was unlinked from the project " & linkedProjectNumber, planningProjectNumber, "", planningProjectKey)
                End If
            Next

            Return setResponse()
        End Function

        ''' <summary>
        ''' Creates links to selected projects
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks>Links to the provided PlanningProject</remarks>
        Public Function linkToProjects(request As ASObject) As ASObject
            Dim linkedProjectKey As Long
            Dim linkedProjectNumber As String = ""

            If initRequest(request) = False Then Return response

            Dim planningProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
            If planningProjectKey <= 0 OrElse checkAccess("tProject", planningProjectKey) = False Then Return setResponseAccessDenied()

            ' projectNumber
            Dim planningProjectNumber As String = u.OverrideBlank(parms("ProjectNumber"))

            ' projectList array with ProjectKey and ProjectNumber
            Dim selectedProjects As Array = parms("projectList")

            For i = 0 To selectedProjects.Length - 1
                linkedProjectKey = u.OverrideBlank(selectedProjects(i)("ProjectKey"), 0)
                linkedProjectNumber = u.OverrideBlank(selectedProjects(i)("ProjectNumber"))
                ' Invalid or inaccessible entries are skipped the same way as in
                ' removeLinkedProjects.
                If linkedProjectKey <= 0 OrElse checkAccess("tProject", linkedProjectKey) = False Then Continue For

                d.removeParameters()
                d.addParameter("@PlanningProjectKey", planningProjectKey)
                d.addParameter("@ProjectKey", linkedProjectKey)
                d.addParameter("@Action", "link")
                d.addParameter("@CompanyKey", companyKey)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectLinkPlanningProject", True)   'Return Values 0,1=Success  Negative=Error
                If d.ReturnValue >= 0 Then
                    f.LogEvent(companyKey, userKey, "Project", linkedProjectKey, "Project Updated", 0, "Project " & linkedProjectNumber & " was linked to the planning project " & planningProjectNumber, linkedProjectNumber, "", linkedProjectKey)
                    f.LogEvent(companyKey, userKey, "Project", planningProjectKey, "Project Updated", 0, "Planning Project " & planningProjectNumber & " was linked to the project " & linkedProjectNumber, planningProjectNumber, "", planningProjectKey)
                End If
            Next

            Return setResponse()
        End Function

        ''' <summary>
        ''' Gets all projects that can be linked to the provided PlanningProject
        ''' </summary>
        ''' <param name="request">ASObject</param>
        ''' <returns>ASObject</returns>
        ''' <remarks></remarks>
        Public Function getAvailableLinkProjects(request As ASObject) As ASObject
            If initRequest(request) = False Then Return response

            Dim planningProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
            ' A key of 0 or less skips the access check, so the search also runs without an
            ' existing planning project.
            If planningProjectKey > 0 AndAlso checkAccess("tProject", planningProjectKey) = False Then Return setResponseAccessDenied()

            ' The search text is upper-cased to match the UPPER() comparisons below. Description
            ' is compared without UPPER, so matches on it depend on the column's collation.
            Dim searchText As String = u.OverrideBlank(parms("searchText")).ToUpper()
            Dim parmClientKey As Long = u.OverrideBlank(parms("clientKey"), 0)
            Dim parmGLCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), 0)
            Dim parmMultiCurrency As Int16 = u.OverrideBlank(parms("multiCurrency"), 0)
            Dim parmCurrencyID As String = u.OverrideBlank(parms("currencyID"), "")
            ' Defaults to 1, so projects are limited to the given client unless the caller sends
            ' 0.
            Dim parmRequirePlanningProjectClientMatch As Int16 = u.OverrideBlank(parms("requirePlanningProjectClientMatch"), 1)
            Dim restrictByGLCompany As Boolean = f.restrictToGLCompany(userKey)
            Dim excludeKeys As New List(Of String)
            Dim query As String
            'Convert list parameter of integers to a saver SQL string
            For Each excludeKey In u.OverrideBlank(parms("excludeProjectKeys"), "").Split(","c)
                Dim tmpLong As Long
                If Long.TryParse(excludeKey.Trim, tmpLong) Then excludeKeys.Add(tmpLong.ToString)
            Next

            d.removeParameters()
            d.addParameter("@companyKey", companyKey)

            query = "SELECT p.ProjectKey, p.ProjectNumber, p.ProjectNumber + ' ' + p.ProjectName as ProjectFullName, c.CompanyName"
            query += " FROM tProject p (nolock)"
            query += " LEFT JOIN tCompany c (nolock) on p.ClientKey = c.CompanyKey"
            query += " WHERE p.CompanyKey = @companyKey"

            If u.OverrideBlank(parms("activeOnly"), False) Then query += " AND p.Active = 1"
            ' Excludes templates, projects already linked to a planning project, and planning
            ' projects themselves. A NULL in any of these columns counts as 0.
            query += " AND ISNULL(p.Template, 0) = 0"
            query += " AND ISNULL(p.PlanningProjectKey, 0) = 0"
            query += " AND ISNULL(p.PlanningProject, 0) = 0"
            If parmRequirePlanningProjectClientMatch = 1 Then
                d.addParameter("@clientKey", parmClientKey)
                query += " AND p.ClientKey = @clientKey"
            End If
            If parmMultiCurrency = 1 Then
                ' With multi-currency on, an empty currencyID matches only projects whose
                ' CurrencyID is NULL.
                If parmCurrencyID.Length = 0 Then
                    query += " AND p.CurrencyID is null "
                Else
                    d.addParameter("@currencyID", parmCurrencyID)
                    query += " AND p.CurrencyID = @currencyID"
                End If
            End If
            d.addParameter("@glCompanyKey", parmGLCompanyKey)
            d.addParameter("@searchText", searchText) 'Can't use a param twice so only adding once for everything
            If excludeKeys.Count > 0 Then query += " AND p.ProjectKey NOT IN (" + String.Join(", ", excludeKeys) + ")"
            ' An empty search text becomes '%%', which matches any row where at least one of the
            ' four compared columns is non-null.
            query += " AND (UPPER(p.ProjectNumber) like '%' + @searchText + '%' "
            query += " OR UPPER(p.ProjectName) like '%' + @searchText + '%' "
            query += " OR UPPER(c.CompanyName) like '%' + @searchText + '%' "
            query += " OR p.Description like '%' + @searchText + '%' )"
            '-- Always filter by current working GL Company Key as this is a tenant security isolation database level
            query += vbCrLf & " AND (ISNULL(p.GLCompanyKey, 0) = @glCompanyKey"
            query += "  OR "
            query += " ( p.GLCompanyKey in (Select TargetGLCompanyKey from tGLCompanyMap (nolock) Where SourceGLCompanyKey = @glCompanyKey))"
            query += " ) "

            ' In this mode only projects whose GLCompanyKey appears in the user's
            ' tUserGLCompanyAccess rows remain. A NULL GLCompanyKey fails the IN test and is
            ' dropped.
            If restrictByGLCompany Then 'Only add more filtering if not in "all" GL Company mode
                d.addParameter("@userKey", userKey)
                query += vbCrLf & " AND ( p.GLCompanyKey in (Select GLCompanyKey from tUserGLCompanyAccess (nolock) Where UserKey = @userKey))"
            End If

            ' Results are sorted by client name and then project number.
            query += vbCrLf & " Order By c.CompanyName, p.ProjectNumber"

            ' The assembled text query runs with the parameters added above, and the rows are
            ' returned under "foundProjects".
            addTable(d.ExecuteDataTable(CommandType.Text, query), "foundProjects")

            Return setResponse()

        End Function

    End Class

End Namespace
