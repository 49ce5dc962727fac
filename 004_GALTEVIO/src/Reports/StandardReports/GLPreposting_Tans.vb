' Produces the transaction-level GL pre-posting report. run sends the filter parms to
' spRptGLPrePost and builds one multi-line header from the GL company, date range and selected
' modules. It then sorts the rows by date and binds them to rptGLPrePosting_Trans. Module names
' are appended in a fixed order, and the date and company lines are prepended afterwards, so the
' header reads company, From, To, modules. The DBSession loaded for the current user provides the
' client wording and the selnorex customization that sets AutoNbrVisible.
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

Public Class GLPreposting_Tans
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(ByVal request As ASObject) As ASObject

        Dim caller As Boolean = OverrideBlank(request("aspxCaller"), False, "")
        If Not initReport(request, caller) Then
            Return response
        Else

            reportName = "GLPreposting_Tans"

            rpt = New rptGLPrePosting_Trans
            Dim cModules As String = ""

            Dim dbs As New DBSession

            ' Blank GLCompanyKey and CreatedByKey both become -1. A GL company of -1 or 0 adds no
            ' company line to the header.
            Dim glCompanyKey As Integer = CInt(OverrideBlank(parms("GLCompanyKey"), -1, ""))
            Dim createdbykey = CInt(OverrideBlank(parms("CreatedByKey"), -1, ""))
            ' The session is loaded before LangS and HasCustomization are called below.
            dbs.Load("user", userKey, False)

            ' Each module flag goes to the procedure as a TinyInt taken straight from parms,
            ' independent of how the header text below treats it.
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
            db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
            db.AddParameter("@VendorInvoices", SqlDbType.TinyInt, DBValue(parms("VendorInvoices")))
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, CObj(glCompanyKey))
            db.AddParameter("@Payments", SqlDbType.TinyInt, DBValue(parms("Payments")))
            db.AddParameter("@ClientInvoices", SqlDbType.TinyInt, DBValue(parms("ClientInvoices")))
            db.AddParameter("@Receipts", SqlDbType.TinyInt, DBValue(parms("Receipts")))
            db.AddParameter("@JournalEntries", SqlDbType.TinyInt, DBValue(parms("JournalEntries")))
            db.AddParameter("@CreditCardCharges", SqlDbType.TinyInt, DBValue(parms("CreditCardCharges")))
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@CreatedByKey", SqlDbType.Int, CObj(createdbykey))
            dv = db.ExecuteDataView("spRptGLPrePost")

            ' Only flags greater than zero add a module name. Each name is followed by a comma
            ' that is trimmed afterwards.
            If OverrideBlank(parms("VendorInvoices"), 0, "") > 0 Then
                cModules = cModules & "Vendor Invoices,"
            End If
            If OverrideBlank(parms("Payments"), 0, "") > 0 Then
                cModules = cModules & "Vendor Payments,"
            End If
            If OverrideBlank(parms("ClientInvoices"), 0, "") > 0 Then
                ' The client label is taken from the session's wording via LangS instead of a
                ' literal.
                cModules = cModules & dbs.LangS("Client") + " Invoices,"
            End If
            If OverrideBlank(parms("Receipts"), 0, "") > 0 Then
                cModules = cModules & dbs.LangS("Client") + " Receipts,"
            End If
            If OverrideBlank(parms("JournalEntries"), 0, "") > 0 Then
                cModules = cModules & "Journal Entries,"
            End If
            If OverrideBlank(parms("CreditCardCharges"), 0, "") > 0 Then
                cModules = cModules & "Credit Card Charges,"
            End If
            ' For example, with Payments and CreditCardCharges set, the text "Vendor
            ' Payments,Credit Card Charges," becomes "Modules:Vendor Payments,Credit Card
            ' Charges". With no module set, cModules stays empty here.
            If Len(cModules) > 0 Then
                cModules = "Modules:" + Left(cModules, cModules.Length - 1)
            End If
            ' EndDate is prepended before StartDate so that From ends up above To.
            If OverrideBlank(parms("EndDate")).Length > 0 Then
                cModules = "To: " & FormatDate(parms("EndDate"), culture, 0) & vbCrLf & cModules
            End If
            If OverrideBlank(parms("StartDate")).Length > 0 Then
                cModules = "From: " & FormatDate(parms("StartDate"), culture, 0) & vbCrLf & cModules
            End If
            If glCompanyKey > 0 Then
                cModules = "By Company: " & GetGLCompanyName(glCompanyKey) & vbCrLf & cModules
            End If

            If db.Populated Then
                ' Rows are ordered by transaction date, then entity and entity key, before
                ' binding.
                dv.Sort = "TransactionDate, Entity, EntityKey"
                ' The whole header goes in as a single condition carrying CRLF line breaks, and
                ' only when rows exist.
                addCondition(cModules, 100)
                rpt.AutoNbrVisible = dbs.HasCustomization("selnorex")

                rpt.conditions = conditions
                rpt.DataSource = dv
            Else
                ' With no rows, only the error is recorded and the header condition is never
                ' added.
                appendError("No Data Found", "row", "", "")
            End If

            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response

        End If

    End Function

End Class

End Namespace
