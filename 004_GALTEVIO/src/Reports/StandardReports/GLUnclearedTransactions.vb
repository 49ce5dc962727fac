' Produces the GL uncleared-transactions report. run calls spRptGLTransaction for one GL account
' and date range with @Cleared fixed at 0. It adds header conditions for the account, the GL
' company choice and the dates, and binds the rows to rptGLUncleared. Company conditions and the
' company logo apply only when the user's session has UseGLCompanies set. Scheduled runs over a
' fixed row count record an error instead of being rendered.
Option Strict Off

Imports System.Web
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework.Core.Reporting.Common
Imports GALTEVIO.Framework.Managers
Imports GALTEVIO.Framework.Core
Imports GALTEVIO.Framework.Core.Security

Namespace Reports.StandardReports

Public Class GLUnclearedTransactions
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(ByVal request As ASObject) As ASObject

        loadLanguage("{'S_35214':{'text':'GL Account: ','DE':'GL-Konto: ','stringKey':35214,'ES':'Cuenta GL: ','FR':'Compte GL: '},'S_35215':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35215,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35216':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35216,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35217':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35217,'ES':'Empresa: ','FR':'Société: '},'S_35218':{'text':'From: ','DE':'Von: ','stringKey':35218,'ES':'De: ','FR':'De: '},'S_35219':{'text':'To: ','DE':'An: ','stringKey':35219,'ES':'Para: ','FR':'À: '}}")
        ' The init flag is always False here, unlike reports that read aspxCaller from the
        ' request.
        If Not initReport(request, False) Then
            Return response
        Else

            reportName = "GLUnclearedTransactions"

            rpt = New rptGLUncleared

            Dim dbs As New DBSession()
            dbs.Load("user", userKey, False)

            Dim row As DataRow

            ' glCompanyKey is a Long that defaults to -1 for a blank parm. The values -1, 0 and
            ' positive select different header text below.
            Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")

            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBValue(parms("GLAccountKey")), 0, 0)
            db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
            db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
            ' @Cleared is fixed at 0 rather than taken from parms.
            db.AddParameter("@Cleared", SqlDbType.Int, 16, 0, 0, 0)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, glCompanyKey)
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            dv = db.ExecuteDataView("spRptGLTransaction")

            ' The account condition is added on every run. A blank GLAccountKey is passed to
            ' GetAccountName as 0.
            addCondition("|35214|GL Account: |" & GetAccountName(OverrideBlank(parms("GLAccountKey"), 0L, "")), 100)

            ' When the session does not use GL companies, no company condition or logo is set at
            ' all.
            If dbs.UseGLCompanies Then
                ' For example, -1 shows "All Companies", 0 shows "No Company Specified", and 7
                ' looks up that company's row for its name and report logo.
                If glCompanyKey = -1 Then
                    addCondition("|35215|All Companies|", 100)
                ElseIf glCompanyKey = 0 Then
                    addCondition("|35216|No Company Specified|", 100)
                Else
                    row = GetGLCompanyRow(glCompanyKey)
                    addCondition("|35217|Company: |" & OverrideNull(row("GLCompanyName"), ""), 100)
                    ' A null ReportLogo becomes an empty string on the report.
                    rpt.msGLCompanyLogo = OverrideNull(row("ReportLogo"), "")
                End If
            End If
            If OverrideBlank(parms("StartDate")).Length > 0 Then
                addCondition("|35218|From: |" & FormatDate(parms("StartDate"), culture, 0), 100)
            End If
            If OverrideBlank(parms("EndDate")).Length > 0 Then
                addCondition("|35219|To: |" & FormatDate(parms("EndDate"), culture, 0), 100)
            End If

            If db.Populated Then
                ' Only scheduled runs, where calendarReportKey > 0, are limited. There, 5001 rows
                ' records the error and leaves the report unbound, while an interactive run with
                ' the same rows is bound normally.
                If (OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000) Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                Else
                    rpt.conditions = conditions
                    rpt.DataSource = dv
                End If

            Else
                appendError("No Data Found", "row", "", "")
            End If

            ' The report runs only when neither the empty-result nor the row-limit error was
            ' appended.
            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response

        End If

    End Function

End Class

End Namespace
