' Runs the project reconciliation summary stored procedure for one project and binds the result to
' its report. When no rows come back, it records "No Data Found" and skips rendering.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    Public Class ProjectReconciliationSummary
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

        Public Overrides Function run(ByVal request As ASObject) As ASObject
            If Not initReport(request) Then
                Return response
            End If

            reportName = "ProjectReconciliationSummary"
            rpt = New rptProjectReconciliationSummary
            ' Clears any parameters left on the shared data object before @ProjectKey is added.
            d.RemoveParameters()

            ' A missing project key is sent as 0.
            Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)

            d.AddParameter("@ProjectKey", projectKey)

            dv = d.ExecuteDataView("spRptProjectReconciliationSummary")
            If d.Populated Then
                rpt.DataSource = dv
            Else
                appendError("No Data Found")
            End If
            If Not errorsExist Then runReport()

            setEndTime()
            Return response
        End Function

    End Class
End Namespace
