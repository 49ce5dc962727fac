' Supplies a project's completed or overdue assignments over a date range to an email section.
' After the request and project access checks, it settles the heading and reads the optional date
' range. It then loads the rows from sptEmailTemplateGetAssignments into assignmentsTable, and
' formatShortDate is available for the date cells. The heading is first chosen from the type and
' then replaced by the section name when that row exists.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class project_assignments
    Inherits EmailBase

    Protected projectKey As Long = 0
    Protected assignmentType As String = "completed"
    Protected headingText As String = "Completed Assignments"
    Protected weekStartDate As String = ""

    Protected assignmentsTable As DataTable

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

        ' The type is lower-cased, so OVERDUE also matches; any other value gets the Completed
        ' heading yet is still passed unchanged to @Type.
        assignmentType = LCase(u.OverrideBlank(Request.QueryString("type"), "completed"))
        If assignmentType = "overdue" Then
            headingText = "Overdue Assignments"
        Else
            headingText = "Completed Assignments"
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@EmailTemplateSectionKey", u.OverrideBlank(Request.QueryString("k"), 0L, ""), 0S, 0S)
        Dim dr As DataRow = d.ExecuteDataRow("sptEmailTemplateSectionGet")
        If dr IsNot Nothing Then
            headingText = u.OverrideBlank(dr("SectionName"), headingText)
        End If

        ' The range defaults to the seven days ending today; a date parameter that CDate rejects
        ' is ignored and its default kept.
        Dim startDate As Date = Date.Today.AddDays(-7)
        Dim endDate As Date = Date.Today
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

        ' The shown start date uses the full month name, the day without a leading zero and a
        ' four-digit year.
        weekStartDate = startDate.ToString("MMMM d, yyyy")
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(projectKey), 0S, 0S)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 8, CObj(startDate), 0S, 0S)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 8, CObj(endDate), 0S, 0S)
        d.AddParameter("@Type", SqlDbType.VarChar, 20, CObj(assignmentType), 0S, 0S)
        assignmentsTable = d.ExecuteDataTable("sptEmailTemplateGetAssignments")
    End Sub

    ''' <summary>
    ''' Returns an empty string for null, DBNull or a value CDate cannot convert; otherwise returns
    ''' the abbreviated month and the day.
    ''' </summary>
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

End Class
End Namespace
