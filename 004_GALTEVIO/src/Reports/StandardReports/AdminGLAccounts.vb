' Lists the company's GL accounts. It runs sptGLAccountGetList for companyKey into rptGLAccounts
' and stamps the header with the logged-in company name from the user's DBSession, then renders
' and exports through runReport.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class AdminGLAccounts
	Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Sub New()
    End Sub
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False, "")

        If Not initReport(request, aspxCaller, False) Then Return response

        ' Loaded for userKey; only its LoggedCompanyName entry is used, and only when data exists.
        Dim oDBSession As New DBSession
        oDBSession.Load("user", userKey, False)

        reportName = "AdminGLAccounts"
        rpt = New rptGLAccounts()

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)

        dv = d.ExecuteDataView("sptGLAccountGetList")
        If d.Populated Then

            rpt.txtCompanyName.Text = oDBSession.Session("LoggedCompanyName")
            rpt.DataSource = dv
        Else
            appendError("No Data Found", "row", "", "")
        End If

        If Not errorsExist Then
            runReport()
        End If
        setEndTime()
        Return response
    End Function

End Class
End Namespace
