' Loads a project's deliverables into deliverablesTable for an email section once the request
' passes initRequest and the caller has access to the project. The heading is taken from the
' section row when one exists.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class project_deliverables
    Inherits EmailBase

    Protected headingText As String = "Deliverables Status"
    Protected projectKey As Long = 0
    Protected weekDate As String = ""

    Protected deliverablesTable As DataTable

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

        ' The date label always uses today's date, not a query parameter, in full month, day and
        ' year form.
        weekDate = "As of " & Date.Today.ToString("MMMM d, yyyy")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(projectKey), 0S, 0S)
        deliverablesTable = d.ExecuteDataTable("sptEmailTemplateGetDeliverables")
    End Sub

End Class
End Namespace
