' Looks up the calendar report for the request key with a stored procedure and ends the response
' if no row comes back, then reads report and error flags from the email data to choose one of
' three headings; only the created-report case builds a full view link from the file query string.
Namespace WJAPP.EmailDesigns
Public Class TM_scheduled_reports
    Inherits EmailBase
    Protected hasReportData As Boolean = True
    Protected hasErrorData As Boolean = False
    Protected viewLink As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' handle initial setup
        If Not initRequest() Then
            setResponseAccessDenied()
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CalendarReportKey", key, 0, 0)
        row = d.ExecuteASObject("sptCalendarReportGet")

        If row Is Nothing Then
            responseEnd()
        End If

        hasReportData = u.OverrideBlank(emailData("hasReportData"), True, "")
        ' Report data is checked before errors below, so when both flags are true the
        ' created-report heading wins.
        hasErrorData = u.OverrideBlank(emailData("HasErrors"), False, "")
        ' build heading
        If hasReportData Then
            emailHeading = "|37162|Your recurring report has been created:|"
            viewLink = appLinkFullPath(u.OverrideBlank(emailData("fileQS")))
        ElseIf hasErrorData Then
            emailHeading = "|41138|Your recurring report has errors. Please review the schedule report results for error message|"
        Else
            emailHeading = "|37163|Your recurring report has no data. Please review the schedule report options if there should be data|"
        End If
    End Sub
End Class
End Namespace
