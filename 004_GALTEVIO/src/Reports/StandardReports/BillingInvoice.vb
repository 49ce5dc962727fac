' Produces one combined client invoice document from a comma-separated list of invoice keys. Each
' invoice row from vInvoicePrint is rendered in one of two ways: by the Invoice layout report when
' layouts are enabled and the row has a layout, or otherwise by rptInvoiceBody over a filtered
' copy of the data. The pages from every invoice are appended to one SectionReport. After that,
' the matching invoices are flagged as printed or emailed, a realtime notification is sent, and
' the combined document is exported. Any exception is caught and recorded as a response error.
Imports System
Imports System.Data
Imports System.IO
Imports System.Web

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Extensibility.Rendering
Imports GrapeCity.ActiveReports.Toc
Imports GrapeCity.ActiveReports.Printing

Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports.Utility
Imports GALTEVIO.Reports.DesignerReports
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class BillingInvoice
    Inherits StandardReportBase

    Public Enum INVOICE_SEND_STATUS
        NONE = 0
        PRINTED = 1
        EMAILED = 2
        PRINTED_AND_EMAILED = 3
    End Enum

    ''' <summary>
    ''' Defaults to PRINTED, so a normal run flags invoices as printed; run switches it to EMAILED
    ''' when the EmailedInvoice parameter is set.
    ''' </summary>
    Public InvoiceSendStatus As INVOICE_SEND_STATUS = INVOICE_SEND_STATUS.PRINTED

#Region " Public Methods "

    Sub New()
        MyBase.New()
    End Sub
    Sub New(ByVal DoNotUseURLEncoding As Boolean)
        MyBase.New(DoNotUseURLEncoding)
    End Sub
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim printCaller = u.OverrideBlank(request("aspxCaller"), False)
        ' Initialize Report and Validate
        If Not initReport(request, printCaller) Then
            Return response
        End If

        'Report file name (not necessary to specify the path or extension)
        reportName = "ClientInvoice"

        ' Create the report
        rpt = New GrapeCity.ActiveReports.SectionReport

        d.RemoveParameters()
        Dim strKeys As String = "", strInvoice As String = ""
        Dim nLayoutKey As Long, nInvoiceKey As Long, nProjectKey As Long = 0, nCampaignKey As Long = 0
        Dim sReportLogo As String = ""
        Dim currencySymbols As Short
        Dim query As String
        Dim invoiceView As DataView
        Dim emailedInvoice As Boolean

        ' Set a flag so we know we're emailing the invoice
        emailedInvoice = u.OverrideBlank(parms("EmailedInvoice"), False)
        If emailedInvoice Then
            InvoiceSendStatus = INVOICE_SEND_STATUS.EMAILED
            DoNotUseURLEncoding = True
        End If

        strKeys = u.OverrideBlank(parms("InvoiceKeys"), "")
        Dim keyParts As New List(Of String)
        ' Only entries that parse as Long are kept. For example, "12, x ,7" becomes "12,7".
        For Each keyPart As String In strKeys.Split(","c)
            Dim keyValue As Long
            If Long.TryParse(keyPart.Trim(), keyValue) Then keyParts.Add(keyValue.ToString())
        Next
        strKeys = String.Join(",", keyParts)
        ' The leading 0 keeps the IN list valid when no key parses. For example, keys "12,7" give
        ' "in (0,12,7)" and an empty list gives "in (0)".
        query = "Select * from vInvoicePrint Where InvoiceKey in (0" & If(strKeys = "", "", "," & strKeys) & ") Order By InvoiceNumber"

        d.RemoveParameters()
        ' Execute stored procedure or query
        invoiceView = d.ExecuteDataView(CommandType.Text, query)

        'Check if currency symbols should be shown
        query = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
        d.RemoveParameters()
        ' When the query returns Nothing (no preference row), the value falls back to 1, which
        ' means symbols are shown.
        currencySymbols = If(d.ExecScalar(CommandType.Text, query), 1)

        Dim fn As New GALTEVIO.Framework.Functions
        Dim DontShowCurrency As Boolean = False
        ' Currency symbols are hidden when the preference is 0 or when the print culture equals
        ' 14337; a blank culture counts as 1033.
        If currencySymbols = 0 Or u.OverrideBlank(permissions.printCulture, 1033L) = 14337L Then 'Do not show currency symbols
            DontShowCurrency = True
        End If
        Try
            ' Assign your dataview to the report DataSource
            If d.Populated Then

                'Work on a copy of the data so the row filter below doesn't affect the invoice loop.
                dv = invoiceView.Table.Copy.DefaultView

                'Create instance key
                Dim instanceKey As Long = New Random().Next()
                Dim iteration As Long = 0

                'Group By invoice
                For Each drv As DataRowView In invoiceView
                    Dim page As Object = Nothing
                    ' If enhanced then create the enhanced report and insert into rpt.Report
                    nLayoutKey = u.OverrideNull(drv("LayoutKey"), 0L)
                    nInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0L)
                    strInvoice = u.OverrideBlank(drv("InvoiceNumber"), "")
                    Dim sCurrencyID As String = u.OverrideNull(drv("CurrencyID"), "")
                    sReportLogo = u.OverrideNull(drv("ReportLogo"), "")
                    nProjectKey = u.OverrideNull(drv("ProjectKey"), 0L)
                    nCampaignKey = u.OverrideNull(drv("CampaignKey"), 0L)

                    ' This is reassigned for each invoice, so the file name follows the last
                    ' invoice processed. For example, invoice " INV 5+1" becomes
                    ' "ClientInvoice_INV_5_1", provided FileSystemSafe keeps those characters.
                    reportName = "ClientInvoice_" & u.FileSystemSafe(strInvoice.Trim(), "_").Replace("+", "_").Replace(" ", "_")

                    ' The preference is read again for every row. The layout path needs both the
                    ' preference and a positive LayoutKey; otherwise the standard body report is
                    ' used.
                    If u.OverrideBlank(fn.GetPreference(companyKey, "EnableInvoiceEstimateLayouts"), False) And nLayoutKey > 0 Then
                        iteration += 1
                        Dim rptInvoice As New Invoice
                        rptInvoice.instanceKey = instanceKey
                        rptInvoice.iteration = iteration
                        rptInvoice.emailedInvoice = emailedInvoice

                        Dim request2 = New RemoteObjectRequest(companyKey, userKey)
                        With request2
                            .clearParams()
                            .addParam("invoiceKey", nInvoiceKey)
                            .addParam("layoutKey", nLayoutKey)
                            request2("aspxCaller") = printCaller
                            ' runReportOnly asks the layout report to return its rendered report
                            ' in the response instead of exporting it, so its pages can be merged
                            ' below.
                            .addParam("runReportOnly", True)
                        End With

                        ' Call the layout run method
                        Dim layoutResponse As ASObject = rptInvoice.run(request2)

                        ' Pass back.
                        If Not responseErrorsExist(layoutResponse) Then
                            page = layoutResponse("report")
                        Else
                            appendError(getResponseErrorMessage(layoutResponse))
                        End If
                    Else
                        ' The filter is set on the copy in dv, which limits the body report to the
                        ' current invoice's rows without disturbing the loop over invoiceView.
                        dv.RowFilter = "InvoiceKey = " & nInvoiceKey
                        Dim userSession As New DBSession
                        userSession.Load("user", userKey, False)
                        page = New rptInvoiceBody
                        page.culture = printCulture
                        page.ClientLabel = userSession.LangS("Client")
                        page.UseGLCompanies = u.OverrideBlank(permissions.Pref("UseGLCompany"), False)
                        page.DataSource = dv
                        page.msForeignCurrencyID = sCurrencyID
                        ' Currency formats are removed either for a foreign currency invoice or
                        ' when symbols are suppressed company-wide.
                        If sCurrencyID.Length > 0 Or DontShowCurrency Then page.mbRemoveCurrencyFormats = True
                        page.msGLCompanyLogo = sReportLogo
                        page.isWJApp = u.OverrideBlank(parms("isWJApp"), False)
                        page.mlUserKey = userKey

                        runOnly(page)

                        ' Only the standard path logs a print event here, and only when the
                        ' invoice is not being emailed.
                        If Not emailedInvoice Then fn.LogEvent(userSession, "Client Invoice", nInvoiceKey, "Invoice Printed", nProjectKey, "Invoice " & strInvoice.Trim() & " was printed by " & userSession.UserName, , , nCampaignKey)
                    End If

                    ' page stays Nothing when the layout report returned errors, so that invoice
                    ' adds no pages.
                    If Not page Is Nothing Then
                        ' Pages are appended in InvoiceNumber order, matching the query's sort.
                        rpt.Document.Pages.AddRange(page.Document.Pages)
                    End If
                Next
            Else
                appendError("No Data Found")
            End If

            ' send back the appropriate flag for transaction updating purposes
            If InvoiceSendStatus > 0 Then
                Dim invoicePrintUpdate As String
                Select Case InvoiceSendStatus
                    Case INVOICE_SEND_STATUS.PRINTED
                        invoicePrintUpdate = "Printed = 1"
                    Case INVOICE_SEND_STATUS.EMAILED
                        invoicePrintUpdate = "Emailed = 1"
                    Case INVOICE_SEND_STATUS.PRINTED_AND_EMAILED
                        invoicePrintUpdate = "Printed = 1, Emailed = 1"
                End Select

                ' Only invoices with InvoiceStatus 4 are flagged, and the key list is rebuilt by
                ' u.KeyList from the raw InvoiceKeys parameter.
                query = "Update tInvoice Set " & invoicePrintUpdate & "Where InvoiceStatus = 4 and InvoiceKey in (0," & u.KeyList(parms("InvoiceKeys")) & ")"
                d.ExecNonQuery(CommandType.Text, query, True)

                u.realTimeNotification(companyKey, userKey, "billing.invoice", New ASObject())
            End If

            ' Run and Render your report
            If Not errorsExist Then
                ' The invoice pages have already been rendered into rpt.Document, so the combined
                ' document is exported rather than run again.
                exportOnly()
            End If
            ' Iteration and the original key list are echoed back so the caller can match this
            ' response to its request.
            response("data").Add("Iteration", u.OverrideBlank(parms("Iteration"), 0L, ""))
            response("keys") = u.OverrideBlank(parms("InvoiceKeys"), "")
            response("reportType") = "Invoice"

        Catch e As Exception
            ' Any failure during rendering, the status update or the export is recorded as an
            ' error rather than thrown, and the end time is still set.
            appendError(e.Message)
        End Try

        ' Set End Time
        setEndTime()

        Return response

    End Function

#End Region
End Class

End Namespace
