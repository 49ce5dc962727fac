' Builds the cash receipts journal report. It loads localized labels, loads the user's session and
' copies the selected GL company and client keys into the temp tables #GLCompanyKeys and
' #ClientKeys. It then calls spRptARReceiptJournal with the company, date range, parent client and
' user as parameters. The returned view is filtered by GL account and given labelled criteria,
' then bound to the report and run. The connection stays open from the temp table step to the end
' so the temp tables remain visible to later commands on it.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports System.Web
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class ARCashReceiptsJournal
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As ASObject) As ASObject
        loadLanguage("{'S_34981':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':34981,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_34980':{'text':'GL Account: ','DE':'GL-Konto: ','stringKey':34980,'ES':'Cuenta GL: ','FR':'Compte GL: '},'S_34979':{'text':'Client: ','DE':'Kunde: ','stringKey':34979,'ES':'Cliente: ','FR':'Client: '},'S_34978':{'text':'From ','DE':'Von ','stringKey':34978,'ES':'De ','FR':'De '},'S_34983':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34983,'ES':'Empresa: ','FR':'Société: '},'S_34982':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':34982,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'}}")
        ' If initialization fails, the method returns the response at once, before any table or
        ' query work.
        If Not initReport(request) Then Return response

        ReportName = "ARCashReceiptsJournal"
        rpt = New rptARCashJournal
        Dim sSQL As String
        Dim sCriteria As String
        Dim oSession As New DBSession

        oSession.Load("user", UserKey, False)

        Dim sGLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
        Dim sGLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames"), "")
        Dim sClientKeys As String = u.OverrideBlank(parms("ClientKeys"), "")
        Dim sClientNames As String = u.OverrideBlank(parms("ClientNames"), "")
        ' A blank parent client key becomes -1, so the parent client condition below is added only
        ' for a real positive key.
        Dim lParentClientKey As Long = u.OverrideBlank(parms("ParentClientKey"), -1L, "")
        Dim bRestrictToGLCompany As Boolean = u.DBBool(u.OverrideNull(permissions.Pref("RestrictToGLCompany"), 0L))
        Dim aKeys As String()

        ' Temp tables last only as long as their connection, so auto-close is turned off here and
        ' turned back on near the end.
        d.AutoCloseConnection = False
        ' Clears parameters left on the data object so the plain text commands below run without
        ' them.
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
        If sGLCompanyKeys <> "" Then
            aKeys = sGLCompanyKeys.Split(","c)
            Dim k As Long
            For i As Integer = 0 To aKeys.Length - 1
                ' Each comma-separated piece is converted to a key, and a blank piece becomes 0.
                ' For example, "3,,-1" inserts 3 and 0 and skips -1, because only negative keys
                ' fail the test.
                k = u.OverrideBlank(aKeys(i), 0L, "")
                If k >= 0 Then d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & k.ToString & ")", True)
            Next
        End If

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKeys (ClientKey int NULL)", True)
        If sClientKeys <> "" Then
            aKeys = sClientKeys.Split(","c)
            Dim k As Long
            For i As Integer = 0 To aKeys.Length - 1
                k = u.OverrideBlank(aKeys(i), 0L, "")
                If k >= 0 Then d.ExecNonQuery(CommandType.Text, "INSERT #ClientKeys (ClientKey) VALUES (" & k.ToString & ")", True)
            Next
        End If

        sCriteria = ""

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        d.AddParameter("@ParentClientKey", SqlDbType.Int, lParentClientKey)
        d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
        dv = d.ExecuteDataView("spRptARReceiptJournal")

        If d.Populated Then
            ' Only scheduled runs (CalendarReportKey above 0) are capped. A scheduled run with
            ' more than 5000 rows records an error instead of building the report, and that error
            ' stops runReport.
            If u.OverrideNull(CalendarReportKey, 0L) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else
                'set criteria for report
                addCondition("|34978|From |" & u.FormatDate(parms("StartDate"), culture, 0) & " to " & u.FormatDate(parms("EndDate"), culture, 0), 100)

                ' The GL account filter is applied to the returned rows rather than passed to the
                ' procedure. Because sCriteria is still empty here, key 12 gives the filter
                ' "GLAccountKey = 12".
                If u.OverrideBlank(parms("GLAccountKey"), 0L, "") > 0 Then
                    addCondition("|34980|GL Account: |" & f.GetAccountName(CLng(parms("GLAccountKey"))), 100)
                    If Len(sCriteria) > 0 Then
                        sCriteria &= " AND GLAccountKey = " & parms("GLAccountKey")
                    Else
                        sCriteria &= "GLAccountKey = " & parms("GLAccountKey")
                    End If
                End If

                If oSession.UseGLCompanies Then
                    ' Names arrive separated by pipes, so "North|South" is shown as "North,
                    ' South". This condition appears only when the session uses GL companies.
                    If sGLCompanyNames.Length > 0 Then addCondition("|0|GL Company: |" & sGLCompanyNames.Replace("|", ", "), 100)
                End If

                If sClientNames.Length > 0 Then addCondition("|0|Clients: |" & sClientNames.Replace("|", ", "), 100)

                If lParentClientKey > 0 Then addCondition("|0|Parent Client: |" & f.GetCompanyName(lParentClientKey), 100)


                ' An empty criteria string leaves every row visible.
                dv.RowFilter = sCriteria
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            ' An empty result adds this error, which stops runReport.
            appendError(
            "No Data Found",
            "row", "", "")
        End If

        'run report
        If Not (errorsExist) Then runReport()

        ' This runs whether or not the report ran, so the data object always gets auto-close back.
        d.AutoCloseConnection = True
        setEndTime()
        Return response
    End Function
End Class
End Namespace
