' Gathers the completed, overdue and upcoming tasks of a project for an email section, after the
' request and project access checks and the optional section-name heading. One call to
' sptEmailTemplateGetTaskOverview returns a data set whose first three tables become the three
' task lists. The date window defaults to a week either side of today. formatShortDate and
' daysUntilDue format the rows' dates.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class task_overview
    Inherits EmailBase

    Protected headingText As String = "Tasks Overview"
    Protected projectKey As Long = 0
    ''' <summary>
    ''' These initializers fix the default window when the page is constructed; query dates replace
    ''' them only when CDate accepts them.
    ''' </summary>
    Protected startDate As Date = Date.Today.AddDays(-7)
    Protected endDate As Date = Date.Today.AddDays(7)

    Protected completedTasks As DataTable
    Protected overdueTasks As DataTable
    Protected upcomingTasks As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then
            setResponseAccessDenied()
            Exit Sub
        End If

        projectKey = u.OverrideBlank(Request.QueryString("projectKey"), 0L, "")
        If projectKey = 0 OrElse Not checkAccess("tProject", projectKey, "", True, False, False, "") Then
            setResponseAccessDenied()
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@EmailTemplateSectionKey", u.OverrideBlank(Request.QueryString("k"), 0L, ""), 0S, 0S)
        Dim dr As DataRow = d.ExecuteDataRow("sptEmailTemplateSectionGet")
        If dr IsNot Nothing Then
            headingText = u.OverrideBlank(dr("SectionName"), headingText)
        End If

        Dim startDateParam As String = u.OverrideNull(Request.QueryString("startDate"))
        Dim endDateParam As String = u.OverrideNull(Request.QueryString("endDate"))
        If startDateParam <> "" Then
            Try
                startDate = CDate(startDateParam)
            Catch
            End Try
        End If
        If endDateParam <> "" Then
            Try
                endDate = CDate(endDateParam)
            Catch
            End Try
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(projectKey), 0S, 0S)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 8, CObj(startDate), 0S, 0S)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 8, CObj(endDate), 0S, 0S)
        Dim ds As DataSet = d.ExecuteDataset("sptEmailTemplateGetTaskOverview")

        ' With fewer than three tables, all three lists stay Nothing. Tables are taken by
        ' position, so their order must be completed, overdue, upcoming.
        If ds Is Nothing OrElse ds.Tables.Count < 3 Then Return
        completedTasks = ds.Tables(0)
        overdueTasks = ds.Tables(1)
        upcomingTasks = ds.Tables(2)
    End Sub

    Protected Function formatShortDate(ByVal dateVal As Object) As String
        If dateVal Is Nothing OrElse IsDBNull(dateVal) Then
            Return ""
        End If
        Try
            Return CDate(dateVal).ToString("MMM d")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Counts whole days from today to the due date with the time of day dropped, so a due time
    ''' tomorrow gives 1 and one yesterday gives -1. Null, DBNull or an unconvertible value gives 0,
    ''' the same as a task due today.
    ''' </summary>
    Protected Function daysUntilDue(ByVal dateVal As Object) As Integer
        If dateVal Is Nothing OrElse IsDBNull(dateVal) Then
            Return 0
        End If
        Try
            Dim dueDate As Date = CDate(dateVal)
            dueDate = dueDate.Date
            Return CInt(dueDate.Subtract(Date.Today).TotalDays)
        Catch
            Return 0
        End Try
    End Function

End Class
End Namespace
