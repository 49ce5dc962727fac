' Produces the GL missing-transactions report. run validates the request through initReport, then
' queries spRptGLMissingTransactions for the chosen company, GL company, date range and user. It
' records header conditions only for the filters that were supplied, then binds the sorted rows to
' rptGLMissingTransactions. parms, dv, rpt, conditions and response all come from
' StandardReportBase, so parms is only read after initReport has returned True.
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

Public Class GLMissingTransactions
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(ByVal request As ASObject) As ASObject

        ' The string keys and default texts registered here are the same ones embedded in the
        ' pipe-delimited condition strings below, such as "|35211|From: |".
        loadLanguage("{'S_35213':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35213,'ES':'Empresa: ','FR':'Société: '},'S_35211':{'text':'From: ','DE':'Von: ','stringKey':35211,'ES':'De: ','FR':'De: '},'S_35212':{'text':'To: ','DE':'An: ','stringKey':35212,'ES':'Para: ','FR':'À: '}}")

        Dim caller As Boolean = OverrideBlank(request("aspxCaller"), False, "")
        ' When init fails, the base response is returned at once and no query runs.
        If Not initReport(request, caller) Then
            Return response
        Else

            Dim dbs As New DBSession
            dbs.Load("user", userKey, False)

            reportName = "GLMissingTransactions"

            rpt = New rptGLMissingTransactions()



            ' A blank GLCompanyKey becomes -1. That value is still sent to the procedure, but it
            ' fails the > 0 test below, so no company condition is shown.
            Dim glCompanyKey As Integer = CInt(OverrideBlank(parms("GLCompanyKey"), -1, ""))


            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, CObj(glCompanyKey))
            db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
            db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            dv = db.ExecuteDataView("spRptGLMissingTransactions")

            ' A date condition is added only when that date parm is non-blank.
            If OverrideBlank(parms("StartDate")).Length > 0 Then
                addCondition("|35211|From: |" & FormatDate(parms("StartDate"), culture, 0), 100)
            End If
            If OverrideBlank(parms("EndDate")).Length > 0 Then
                addCondition("|35212|To: |" & FormatDate(parms("EndDate"), culture, 0), 100)
            End If
            If glCompanyKey > 0 Then
                addCondition("|35213|Company: |" & GetGLCompanyName(glCompanyKey), 100)
            End If

            ' With no rows, "No Data Found" is appended instead of binding a data source.
            If db.Populated Then

                rpt.AutoNbrVisible = dbs.HasCustomization("selnorex")

                ' Rows are grouped by entity, then approver and company name, with dates ascending
                ' inside each group.
                dv.Sort = "Entity, Approver, CompanyName, TranDate"

                rpt.conditions = conditions
                rpt.DataSource = dv
            Else
                appendError("No Data Found", "row", "", "")
            End If

            If Not errorsExist Then
                runReport()
            End If

            ' The end time is recorded whether or not the report ran.
            setEndTime()

            Return response

        End If

    End Function

End Class

End Namespace
