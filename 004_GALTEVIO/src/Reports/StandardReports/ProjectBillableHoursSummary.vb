' Builds a billable-hours summary report. run reads filter values from the request parameters,
' passes them to a stored procedure, and binds the returned rows to an ActiveReports layout.
' Benchmark and group header/footer flags are set on the layout from those filters before
' runReport renders it. initReport must succeed first, or the existing response is returned
' unchanged.
Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports


    Public Class ProjectBillableHoursSummary : Inherits Framework.StandardReportBase


        Public Overrides Function run(ByVal request As ASObject) As ASObject
            Dim bASPX As Boolean = u.OverrideBlank(request.Item("aspxCaller"), False, "")
            ' On failure nothing is queried; parms and d are only used after this check.
            If Not initReport(request, bASPX) Then Return Me.response
            Me.reportName = "BillableHoursSummary"

            Me.rpt = New rptProjectBillableHoursSummary()

            Dim lUser As Integer = u.OverrideBlank(parms.Item("UserKey"), -1, "")
            Dim lDept As Integer = u.OverrideBlank(parms.Item("DepartmentKey"), -1, "")
            Dim bGroupByDept As Boolean = u.OverrideBlank(parms.Item("GroupByDept"), 0, "")

            Dim lBenchPct As Integer = u.OverrideBlank(parms.Item("BenchmarkPct"), 0, "")
            ' Missing dates fall back to fixed early and late bounds, so an unset range still
            ' passes valid SmallDateTime values.
            Dim startDate As String = u.OverrideBlank(parms.Item("StartDate"), "1/2/1900 12:00:00 AM")
            Dim endDate As String = u.OverrideBlank(parms.Item("EndDate"), "1/1/2079 12:00:00 AM")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
            d.AddParameter("@UserKey", SqlDbType.Int, CObj(lUser))
            d.AddParameter("@DepartmentKey", SqlDbType.Int, CObj(lDept))
            d.AddParameter("@GroupByDept", SqlDbType.TinyInt, bGroupByDept)
            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(startDate), 0, 0)
            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, u.DBValue(endDate), 0, 0)

            Me.dv = Me.d.ExecuteDataView("spRptBillableHoursSummary")

            rpt.BenchMarkPct = lBenchPct
            rpt.bUseBenchmark = (lBenchPct <> 0)
            rpt.bGhGfVisible = False
            ' Department 0 counts as "no department" for the checks below, but the query already
            ' received the original value.
            If lDept = 0 Then lDept = -1
            ' Any user or department filter disables the benchmark; for example, lDept = 5 gives
            ' bUseBenchmark = False. With neither filter, group sections show only when grouping
            ' by department.
            If Not lDept = -1 Or Not lUser = -1 Then
                rpt.bUseBenchmark = False
            Else
                If bGroupByDept Then rpt.bGhGfVisible = True
            End If
            If bGroupByDept = False And lBenchPct <> 0 Then rpt.bGhGfVisible = False

            rpt.DataSource = dv

            ' Rendering is skipped when errors were recorded, though a response is still built.
            If Not Me.errorsExist Then
                runReport()
            End If
            Return Me.setResponse
        End Function

    End Class

End Namespace
