' Loads one email template section by the k query key and exposes its name as the heading and its
' prompt text for the page; a missing key, or a key that returns no row for the company, gets an
' access-denied response.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class free_text
    Inherits EmailBase

    Protected headingText As String = "Free Text"
    Protected promptText As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then
            setResponseAccessDenied()
            Exit Sub
        End If

        Dim sectionKey As Long = u.OverrideBlank(Request.QueryString("k"), 0L, "")
        If sectionKey = 0 Then
            setResponseAccessDenied()
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@EmailTemplateSectionKey", sectionKey, 0S, 0S)
        Dim dr As DataRow = d.ExecuteDataRow("sptEmailTemplateSectionGet")
        ' Without a row, the heading and prompt keep their defaults.
        If dr Is Nothing Then
            setResponseAccessDenied()
        Else
            headingText = u.OverrideBlank(dr("SectionName"), headingText)
            promptText = u.OverrideBlank(dr("PromptText"))
        End If
    End Sub

End Class
End Namespace
