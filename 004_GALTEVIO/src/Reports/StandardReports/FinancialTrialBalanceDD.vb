' Builds the drill-down report for one GL account. run sets the account title on
' rptGLTrailBalanceDD, loads rows through the private getData, and adds condition lines for date,
' companies, class and cash basis before binding them. getData fills #GLCompanyKeys from
' comma-separated keys and calls spRptGLTrialBalanceDD on the connection kept open for it; the
' public getData returns the same rows without rendering.
Imports WJFramework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports 'must be the same as in the .rpx file first line 

Public Class FinancialTrialBalanceDD
    Inherits Framework.StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initReport(request, False) Then Return response
        Me.reportName = "FinancialTrialBalanceDD"
        rpt = New rptGLTrailBalanceDD
        rpt.GLAccount = u.OverrideBlank(parms("GLAccountTitle"))

        dt = getData()
        If d.Populated Then 'no data
            ' Unlike the summary report, this one shows the date as received rather than
            ' culture-formatted and splits company keys on commas.
            If u.OverrideBlank(parms("AsOfDate")).Length > 0 Then addCondition("|35163|As of: |" & parms("AsOfDate"), 100)
            If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
                Dim comps() As String = u.OverrideBlank(parms("GLCompanyKeys")).Split(",")
                Dim str As String = ""
                If comps.Length = 1 Then
                    str = "Company: "
                Else
                    str = "Companies: "
                End If

                For i As Integer = 0 To comps.Length - 1
                    str &= f.GetGLCompanyName(comps(i))
                    If i < comps.Length - 1 Then
                        str &= ", "
                    End If
                Next
                If str.Length > 0 Then addCondition(str, 100)
            End If
            ' Only one class key is taken; a value of 0 or blank adds no class line.
            If u.OverrideBlank(parms("ClassKey"), 0, "") > 0 Then addCondition("|35166|Class: |" & f.GetClassName(parms("ClassKey")), 100)
            If u.OverrideBlank(parms("CashBasis"), 0, "") > 0 Then addCondition("|35165|Cash Basis|", 100)
            rpt.conditions = conditions
            rpt.DataSource = dt
        End If

        If Not errorsExist Then runReport()
        Return setResponse()
    End Function

    Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        addTable(getData(), "table")
        Return setResponse()
    End Function

    Private Function getData() As DataTable
        Try
            ' The connection stays open so the session table #GLCompanyKeys still exists when the
            ' procedure runs; auto close is restored after the Try, even when an exception was
            ' caught.
            d.AutoCloseConnection = False
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys(GLCompanyKey int NOT NULL PRIMARY KEY)", True)
            If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
                ' Keys are comma-separated here, so "3,7" inserts 3 and 7; a blank value leaves
                ' the table empty.
                Dim keys() As String = u.OverrideBlank(parms("GLCompanyKeys")).Split(",")
                For Each key As String In keys
                    d.ExecNonQuery(CommandType.Text, "INSERT INTO #GLCompanyKeys VALUES(" & CLng(key) & ")", True) ' just need primary keys
                Next
            End If

            d.RemoveParameters()
            d.AddParameter("@GLAccountKey", SqlDbType.Int, u.OverrideBlank(parms("GLAccountKey"), 0, ""))
            d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
            d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(parms("ClassKey"), 0, ""), 0))
            ' @GLCompanyKey is always sent as null; the company selection reaches the procedure
            ' only through #GLCompanyKeys.
            d.AddParameter("@GLCompanyKey", DBNull.Value, 0)
            d.AddParameter("@CashBasis", SqlDbType.Int, u.OverrideBlank(parms("CashBasis"), 0, ""))
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)

            dv = d.ExecuteDataView("spRptGLTrialBalanceDD")
            ' No row filter is applied here, so zero-balance rows returned by the procedure are
            ' kept.
            If Not d.Populated Then appendError("No Data Found")
            dt = dv.ToTable
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        d.AutoCloseConnection = True
        Return dt
    End Function


End Class

End Namespace
