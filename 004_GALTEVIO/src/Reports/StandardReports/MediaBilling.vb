
Namespace Reports.StandardReports
''' <summary>
''' Media billing report: the unbilled media order lines (rptMediaBilling) of the insertion orders, broadcast
''' orders and vendor invoices whose date ranges are switched on (IO, BC, Invoice), as the report schedule
''' sends them; HideDetails rolls the lines up and ShowWorksheet adds the billing worksheet column.
''' </summary>
Public Class MediaBilling
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If (Not initReport(request, False)) Then Return response
        reportName = "MediaBilling"
        rpt = New rptMediaBilling

        Dim session As New GALTEVIO.Framework.DBSession
        session.Load("user", userKey)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey"), 0))
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.OverrideBlank(parms("GLCompanyKey"), -1, ""))
        For Each kind As String In New String() {"IO", "BC", "Invoice"}
            d.AddParameter("@" & kind, SqlDbType.TinyInt, 16, u.OverrideBlank(parms(kind), 0, ""), 0S, 0S)
        Next
        For Each suffix As String In New String() {"", "BO", "VI"}
            d.AddParameter("@StartDate" & suffix, SqlDbType.DateTime, u.DBValue(parms("StartDate" & suffix)))
            d.AddParameter("@EndDate" & suffix, SqlDbType.DateTime, u.DBValue(parms("EndDate" & suffix)))
        Next
        d.AddParameter("@HideDetails", SqlDbType.Int, u.OverrideBlank(parms("HideDetails"), 0, ""))

        dv = d.ExecuteDataView("spRptMediaBilling")
        If d.Populated Then
            rpt.miHideDetails = u.OverrideBlank(parms("HideDetails"), 0, "")
            rpt.miShowWorksheet = u.OverrideBlank(parms("ShowWorksheet"), 0, "")
            rpt.conditions = conditions
            rpt.txtConditions.Text = conditions
            rpt.DataSource = dv
            rpt.txtCompanyName.Text = session.Session("LoggedCompanyName")
        Else
            appendError("No Data Found", "row")
        End If
        If (Not errorsExist) Then runReport()
        setEndTime()
        Return response
    End Function

End Class
End Namespace
