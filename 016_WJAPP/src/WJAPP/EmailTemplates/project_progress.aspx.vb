' Fills the values of a project progress email. After the request and project access checks, it
' loads one detail row for the project and user and copies its text and counts into fields. It
' then derives the progress bar widths from the percentage. A missing detail row is treated as
' access denied, and the field defaults describe an empty bar before any row is read.
Imports System.Data
Imports System.Data.SqlClient

Namespace WJAPP.EmailTemplates
Public Class project_progress
    Inherits EmailBase

    Protected projectKey As Long = 0

    Protected projectName As String = ""
    Protected projectNumber As String = ""
    Protected statusDate As String = ""
    Protected statusName As String = ""
    Protected percentComplete As Integer = 0
    Protected remainingPercent As Integer = 100
    Protected filledWidth As Integer = 0
    Protected emptyWidth As Integer = 550
    Protected completedCount As Integer = 0
    Protected inProgressCount As Integer = 0
    Protected overdueCount As Integer = 0
    Protected nextSteps As String = ""
    Protected statusNotes As String = ""
    Protected clientNotes As String = ""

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

        ' The status date is stamped from the current time, not any query value, before the row is
        ' read.
        statusDate = formatDayMonthDate(Date.Now)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@ProjectKey", projectKey, 0S, 0S)
        d.AddParameter("@UserKey", userKey, 0S, 0S)
        Dim dr As DataRow = d.ExecuteDataRow("sptEmailTemplateGetProjectDetail")
        If dr Is Nothing Then
            setResponseAccessDenied()
            Exit Sub
        End If

        projectName = u.OverrideBlank(dr("projectName"))
        projectNumber = u.OverrideBlank(dr("projectNumber"))
        statusName = u.OverrideBlank(dr("statusName"))
        percentComplete = CInt(u.OverrideBlank(dr("percentComplete"), 0L, ""))
        completedCount = CInt(u.OverrideBlank(dr("completedTaskCount"), 0L, ""))
        inProgressCount = CInt(u.OverrideBlank(dr("inProgressTaskCount"), 0L, ""))
        overdueCount = CInt(u.OverrideBlank(dr("overdueTaskCount"), 0L, ""))
        nextSteps = u.OverrideBlank(dr("nextSteps"))
        statusNotes = u.OverrideBlank(dr("statusNotes"))
        clientNotes = u.OverrideBlank(dr("clientNotes"))

        ' The bar is 550 units wide, and the two widths always sum to 550. At 37 percent,
        ' 550*37/100 is 203.5, which CInt rounds to even as 204, leaving 346 empty.
        remainingPercent = 100 - percentComplete
        filledWidth = CInt(550 * percentComplete / 100)
        emptyWidth = 550 - filledWidth
    End Sub

End Class
End Namespace
