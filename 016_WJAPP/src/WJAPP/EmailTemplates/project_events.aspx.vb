' Loads the meetings for a project and the current user from sptEmailTemplateGetEvents into the
' meetings table. This happens after the request and project access checks and the optional
' section-name heading. formatEventDateTime is provided for rendering each meeting's time.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class project_events
    Inherits EmailBase

    Protected headingText As String = "Upcoming Meetings"
    Protected projectKey As Long = 0

    Protected meetings As DataTable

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

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(projectKey), 0S, 0S)
        d.AddParameter("@UserKey", userKey, 0S, 0S)
        meetings = d.ExecuteDataTable("sptEmailTemplateGetEvents")
    End Sub

    Protected Function formatEventDateTime(ByVal dateVal As Object) As String
        If dateVal Is Nothing OrElse IsDBNull(dateVal) Then
            Return ""
        End If
        Try
            ' Joins the long date and a lower-cased 12-hour time with " at ", giving a time part
            ' such as 2:05 pm; null, DBNull or an unconvertible value yields an empty string.
            Return CDate(dateVal).ToString("MMMM d, yyyy") & " at " & CDate(dateVal).ToString("h:mm tt").ToLower()
        Catch
            Return ""
        End Try
    End Function

End Class
End Namespace
