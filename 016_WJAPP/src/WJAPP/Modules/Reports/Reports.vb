' Serves the reports area to a remote client. Each public method takes an ASObject request and
' runs initRequest first. Most then check a report-specific right, gather criteria data and return
' setResponse(). initRequest adds the "usereports" right on top of the base check, so every entry
' point here needs that right. Most loaders pass a comma-separated list of preference names to the
' private loadModule, which gives it to packageSetup. If addCustomList queued lists earlier in the
' same call, loadModule also adds saved reports, groups, column sets, schedules, views and
' favorites. Other methods build spreadsheet import formulas for report data, create dynamic
' reports, and change report privacy, owner or security groups in bulk.
Imports GALTEVIO.Reports.Enums

Imports GALTEVIO.Reports.Framework

Imports GALTEVIO.Reports.StandardReports

Imports GALTEVIO.Modules.Time
Imports GALTEVIO.Modules.Accounting
Imports GALTEVIO.Framework

Imports System.IO
Imports System.Web

Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Reports
''' <summary>
''' Every public method calls initRequest before it reads parms, data, companyKey or userKey. When
''' initRequest returns False, the method returns response unchanged. This guard comes first in
''' every method below.
''' </summary>
Public Class Reports
    Inherits RemoteObjectHandler

    Private s As New DBSession
    ''' <summary>
    ''' Maps a list constant such as "tReport" to an output name. It stays Nothing until
    ''' addCustomList runs. loadModule adds its extra list, schedule, view and favorite data only
    ''' when this is not Nothing, so addCustomList must be called before loadModule in the same
    ''' method.
    ''' </summary>
    Private customLists As Hashtable

    ''' <summary>
    ''' The base check runs first, and its failure returns False at once. Only then is "usereports"
    ''' tested; if it is missing, an access-denied entry is appended and False is returned. The
    ''' methods below call initRequest without MyBase, so they all reach this override and all need
    ''' "usereports".
    ''' </summary>
    Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        If (MyBase.initRequest(request, validateTicket, validateClientLogin) = False) Then
            Return False
        End If
        If (MyBase.hasRight("usereports", True) = False) Then
            MyBase.appendAccessDenied()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Generic entry point for the report shell. It uses the shared private loader with a short
    ''' preference list and no queued lists.
    ''' </summary>
    Public Function loadModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Only Customizations and FirstMonth are requested and no session IDs are passed.
        ' customLists is not set here, so none of the saved-report, schedule or favorites data is
        ' added.
        loadModule("Customizations,FirstMonth")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Works in two stages. The first stage builds the form package and rights and is guarded by
    ''' loaded("loaded"). The second adds the lists queued by addCustomList and runs whenever
    ''' customLists is set, whether or not the first stage ran. prefs is a comma-separated list of
    ''' preference names, and sessionIDs is a comma-separated list of session keys.
    ''' </summary>
    Private Sub loadModule(Optional ByVal prefs As String = "", Optional ByVal sessionIDs As String = "")

        ' Only the package, the history entry and the rights depend on this check. The custom-list
        ' block further down sits outside it.
        If loaded("loaded") = False Then

            ' will return the whole form
            Dim htmlType As String = ""

            ' When the client names a report in aid, the form key becomes aid plus "_options"; for
            ' aid "ARAging" that gives "ARAging_options". When aid is blank, htmlType stays empty
            ' and packageSetup gets an empty form key.
            If u.OverrideBlank(parms("aid")).Length > 0 Then
                htmlType = parms("aid") & "_options"

                If u.OverrideBlank(parms("reportName")).Length > 0 Then
                    ' App history is written only when aid and reportName are both non-blank. The
                    ' entry uses aid as the action and reportName as the description, under the
                    ' "Reports" area.
                    f.logAppHistory(companyKey, userKey, "Reports", parms("aid"), 0, parms("reportName"), "", "i-reports")
                End If

            End If

            ' Argument slots matter here: sessionIDs goes second and the preference list fourth.
            ' loaddynamicGL and loadscrFinancialGLDD also put their preference lists in the fourth
            ' slot when they call packageSetup directly.
            MyBase.packageSetup(Me.data, sessionIDs, "", prefs, htmlType)

            Dim r As New GALTEVIO.Framework.Rights(userKey)
            ' The rights are attached under data("init"), so this line relies on packageSetup
            ' having created an "init" entry first.
            data("init")("rights") = r.loadRights()
        End If

        ' Only methods that called addCustomList reach this block: loadDash, and loadFinancialPL
        ' through tColumnSet.
        If Not (customLists Is Nothing) Then
            ' This ReportingManager is used only for the views entry added after the loop.
            Dim sm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
            ' Hashtable enumeration order is not defined, so each case sets up its own parameters
            ' and must not depend on another case having run first. The output key is fixed inside
            ' each case; the output name stored as the entry's value is not read here.
            For Each item As DictionaryEntry In customLists
                d.RemoveParameters()
                Select Case item.Key
                    Case "tReport"
                        d.AddParameter("@UserKey", userKey)
                        d.AddParameter("@CompanyKey", companyKey)

                        ' Saved reports for this company and user are fetched by company key and
                        ' user key.
                        dt = d.ExecuteDataTable("sptReportGetCompanyList")
                        ' The flag column is added only when rows came back. An empty result is
                        ' still published under customReports, but without the IsScheduledReport
                        ' column.
                        If dt.Rows.Count > 0 Then
                            dt.Columns.Add("IsScheduledReport", Type.GetType("System.Boolean"))
                            For Each dr In dt.Rows
                                ' Turns the scheduled count into a flag. A row with ScheduledCount
                                ' 3 gets True, and a row with 0 gets False.
                                If dr("ScheduledCount") = 0 Then
                                    dr("IsScheduledReport") = False
                                Else
                                    dr("IsScheduledReport") = True
                                End If
                            Next
                        End If
                        data.Add("customReports", dt)
                    ' Report groups take company, user and @GetMin = 1, in the same parameter
                    ' style as the scheduled-report call below.
                    Case "tReportGroup"
                        'dynamic reporting groups
                        d.AddParameter("@CompanyKey", companyKey)
                        d.AddParameter("@UserKey", userKey)
                        d.AddParameter("@GetMin", 1)
                        dt = d.ExecuteDataTable("sptReportGroupGetList")
                        data.Add("customReportGroups", dt)
                    ' Column sets are fetched by company key alone, with no user filter.
                    Case "tColumnSet"
                        'dynamic column sets
                        d.AddParameter("@CompanyKey", companyKey)
                        dt = d.ExecuteDataTable("sptColumnSetGetList")
                        data.Add("columnSets", dt)
                End Select
            Next
            ' This runs once after the loop for any non-empty queue. Scheduled reports, views and
            ' favorites are therefore added even when only tColumnSet was queued, as in
            ' loadFinancialPL. Here the company key is given an explicit SqlDbType.Int.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@GetMin", 1)
            dt = d.ExecuteDataTable("sptCalendarScheduleReportGetList")
            data.Add("scheduledReports", dt)
            ' Adds the "children" collection of the report views under "views". Callers that add
            ' their own "views" entry with data.Add must not also queue a custom list, or the two
            ' writes would collide on the same key.
            data.Add("views", sm.views("children"))

            'favorites
            d.RemoveParameters()
            ' Favorites are fetched for the fixed action ID "reports.dash" with
            ' OnlyYourOpenAssignments set to 0. They go out through addTable rather than data.Add.
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ActionID", "reports.dash")
            d.AddParameter("@OnlyYourOpenAssignments", 0)
            Dim favorites As DataTable = d.ExecuteDataTable("sptAppFavoriteGetList")
            addTable(favorites, "favorites")

        End If

    End Sub

    'Reports Dashboard  20121127
    Public Function loadDash(ByVal request As ASObject) As ASObject
        ' Report dashboard: it lists saved reports and report groups together with scheduled
        ' delivery data.
        If initRequest(request) = False Then
            Return response
        End If

        'dynamic reporting definitions, groups and scheduled delivery
        addCustomList("tReport", "customReports")
        ' Both lists must be queued before loadModule runs, because loadModule reads customLists
        ' only once. Duplicate constants or names are ignored by addCustomList.
        addCustomList("tReportGroup", "customReportGroups")

        ' MultiCurrency is the only preference requested. The queued lists make loadModule also
        ' add customReports, customReportGroups, scheduledReports, views and favorites.
        loadModule("MultiCurrency")

        Return setResponse()
    End Function
    Public Function loadCustom(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Custom reports need the "reportsrun" right on top of "usereports". Every checkAccess
        ' call in this class passes an empty first argument and 0 as the second.
        If (MyBase.checkAccess("", 0, "reportsrun") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' CustomReportAssignedProjectOnly goes to the client together with Customizations.
        loadModule("CustomReportAssignedProjectOnly,Customizations")
        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           Custom 1099 Report 
'               added 9/30/14
'
'-------------------------------------------------------------
    Public Function loadAP1099Form(ByVal request As ASObject) As ASObject
        ' The 1099 loaders use the one-line guard style; the behaviour is the same as the
        ' block-style checks elsewhere.
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "acct_ap_1099") = False Then Return setResponseAccessDenied()

        loadModule("UseGLCompany,Customizations,FirstMonth")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Uses the same right and the same preference list as loadAP1099Form, so the two differ only
    ''' in the method name the client calls.
    ''' </summary>
    Public Function loadAP1099VendDetail(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "acct_ap_1099") = False Then Return setResponseAccessDenied()

        loadModule("UseGLCompany,Customizations,FirstMonth")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Accrued order detail has its own right, acct_ap_accruedorder.
    ''' </summary>
    Public Function loadAPAccruedOrderDetail(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "acct_ap_accruedorder") = False Then Return setResponseAccessDenied()

        ' The longest preference list in the class. Besides the office, class and GL-company
        ' switches, it sends key, number and name triples for the PO and media prebill accrual
        ' accounts so the client can show those accounts in the criteria.
        loadModule("RequireOffice,ProjectNumStyle,UseGLCompany,UseOffice,FirstMonth,POPrebillAccrualAccountKey,POPrebillAccrualAccountNumber,POPrebillAccrualAccountName,MediaPrebillAccrualAccountKey,MediaPrebillAccrualAccountNumber,MediaPrebillAccrualAccountName,UseClass")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Aging for payables. Like loadARAging, it asks for CurrencyID along with MultiCurrency.
    ''' </summary>
    Public Function loadAPAging(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_ap_aging") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' ShowInactiveInCriteria is included here, so the criteria lists can offer inactive
        ' entries when that preference is on.
        loadModule("Customizations,MultiCurrency,CurrencyID,ShowInactiveInCriteria,UseClass,UseGLCompany,UseOffice")
        Return setResponse()

    End Function
    Public Function loadAPCashDistJournal(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Gated by acct_ap_aging, the same right as loadAPAging, so any user who can open the
        ' aging report can also load this journal.
        If (MyBase.checkAccess("", 0, "acct_ap_aging") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,UseClass,UseGLCompany,Customizations,FirstMonth")
        Return setResponse()

    End Function
    Public Function loadAPCheckList(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The check list has its own right, acct_ap_checks, and the same MultiCurrency,
        ' Customizations and FirstMonth preferences as the PO listing.
        If (MyBase.checkAccess("", 0, "acct_ap_checks") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,Customizations,FirstMonth")
        Return setResponse()

    End Function
    Public Function loadAPException(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Exceptions need acct_ap_exceptions and load only the MultiCurrency and Customizations
        ' preferences.
        If (MyBase.checkAccess("", 0, "acct_ap_exceptions") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,Customizations")
        Return setResponse()

    End Function
    Public Function loadAPPOByProj(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' POs by project use the acct_po_project right; the PO listing below uses acct_po_listing.
        If (MyBase.checkAccess("", 0, "acct_po_project") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,Customizations")
        Return setResponse()

    End Function
    Public Function loadAPPOList(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_po_listing") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,Customizations,FirstMonth")
        Return setResponse()

    End Function

    Public Function loadAPPurchJournal(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The purchase journal asks for GL company, customization and fiscal first-month
        ' preferences, and no currency settings.
        If (MyBase.checkAccess("", 0, "acct_ap_purchjournal") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("UseGLCompany,Customizations,FirstMonth")
        Return setResponse()

    End Function
    Public Function loadAPVoucherDetail(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The voucher detail needs acct_ap_listing.
        If (MyBase.checkAccess("", 0, "acct_ap_listing") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,UseGLCompany,UseOffice,Customizations")
        Return setResponse()

    End Function
    Public Function loadQuestRptToFinance(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Shares acct_ap_listing with loadAPVoucherDetail but requests only Customizations.
        If (MyBase.checkAccess("", 0, "acct_ap_listing") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("Customizations")
        Return setResponse()

    End Function

    Public Function loadARAging(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_ar_aging") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' Unlike the payables aging, the receivables aging also asks for ShowProjectManager and
        ' does not ask for ShowInactiveInCriteria.
        loadModule("Customizations,MultiCurrency,CurrencyID,UseClass,UseGLCompany,UseOffice,ShowProjectManager")
        Return setResponse()

    End Function
    Public Function loadARBillingWS(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Uses proj_billingworksheet, the same right as loadProjectBillingWorksheet. That method's
        ' preference list adds UseGLCompany.
        If (MyBase.checkAccess("", 0, "proj_billingworksheet") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,UseBillingTitles,Customizations")
        Return setResponse()

    End Function
    Public Function loadARCashJournal(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The cash receipts journal has its own right and the common GL company and first-month
        ' preferences.
        If (MyBase.checkAccess("", 0, "acct_ar_cashjournal") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("UseGLCompany,Customizations,FirstMonth")
        Return setResponse()

    End Function
    Public Function loadARChargebackSummary(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The chargeback summary is gated by cbeditbatch.
        If (MyBase.checkAccess("", 0, "cbeditbatch") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' Called with no arguments, so packageSetup gets empty preference and session lists; only
        ' the form key from aid and the rights are set up.
        loadModule()
        Return setResponse()
    End Function

    Public Function loadARInvLineDetail(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Invoice line detail needs acct_ar_invoicelineitemsummary.
        If (MyBase.checkAccess("", 0, "acct_ar_invoicelineitemsummary") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,Customizations")
        Return setResponse()
    End Function


    Public Function loadARStatements(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_ar_statement") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' Active invoice templates are loaded for the company so the client can choose a statement
        ' layout.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Active", 1)
        Dim dt As DataTable = d.ExecuteDataTable("sptInvoiceTemplateGetList")
        ' invoiceTemplates is set only when d.Populated is true; otherwise the key is left out of
        ' the response.
        If (d.Populated) Then
            data("invoiceTemplates") = dt
        End If

        ' The second argument fills the sessionIDs slot, asking for the stored email subject and
        ' body for client statements next to the preference list.
        loadModule("RestrictToGLCompany,RequireGLCompany,Customizations,FirstMonth,UseGLCompany,DefaultEmailStatementMessage,MultiCurrency", "emailSubjectARClientStatement,emailBodyARClientStatement")
        Return setResponse()

    End Function
    ''' <summary>
    ''' Emails a statement file that was already generated for this user. One message goes to each
    ''' recipient, with the file attached and the client-supplied sender, subject and body.
    ''' </summary>
    Public Function emailARStatements(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_ar_statement") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        Try
            ' The file name is resolved by resolveOwnReportFile. An empty path adds error code -6
            ' and returns before any email object is built.
            Dim file As String = MyBase.resolveOwnReportFile(parms("fileName"))
            If (file.Length = 0) Then
                MyBase.appendError(-6, "row")
                Return setResponse()
            End If

            Dim em As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
            With em
                ' Recipients come as one string handed to addMultipleTo. sendIndividual is set
                ' just after, so each address gets its own message.
                .addMultipleTo(u.OverrideBlank(parms("recipients")))
                .sendIndividual = True
                .from = u.OverrideBlank(parms("from"))
                .subject = u.OverrideBlank(parms("subject"))
                .addAttachment(file) 'SendAttachment for Client Statement

                ' This local d shadows the class member d used for database calls elsewhere.
                ' Inside this With block, d is the ASObject that carries the message body.
                Dim d As New ASObject
                d("body") = u.OverrideBlank(parms("body"))
                ' processEmailPage builds the message for the ARStatement email type. sendMail
                ' runs only when it returns more than 0; otherwise nothing is sent and no error is
                ' added here.
                If (.processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ARStatement, 0, Nothing, , d) > 0) Then
                    .sendMail()
                End If
            End With

        Catch ex As Exception
            ' Any exception during resolution or sending becomes a row error with the exception
            ' message, and the response is still returned normally.
            Me.appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function


    Public Function loadARInvBackup(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Invoice backup needs acct_inv_backup and requests only Customizations.
        If (MyBase.checkAccess("", 0, "acct_inv_backup") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("Customizations")
        Return setResponse()
    End Function

    Public Function loadARInvSummary(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The invoice summary adds GL company and currency preferences to Customizations.
        If (MyBase.checkAccess("", 0, "acct_ar_invoicesummary") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("MultiCurrency,UseGLCompany,Customizations")
        Return setResponse()

    End Function
    Public Function loadARPNSalesJournal(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' The PN sales journal and the standard sales journal both use acct_ar_salesjournal. This
        ' one asks for UseClass where the other asks for UseGLCompany.
        If (MyBase.checkAccess("", 0, "acct_ar_salesjournal") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("UseClass,Customizations,FirstMonth")
        Return setResponse()
    End Function

    Public Function loadARSalesJournal(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If (MyBase.checkAccess("", 0, "acct_ar_salesjournal") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        loadModule("UseGLCompany,Customizations,FirstMonth")
        Return setResponse()

    End Function

    Public Function loadCBSplitBilling(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Split billing is gated by cbreSBRpt.
        If (MyBase.checkAccess("", 0, "cbreSBRpt") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' Runs the same active invoice template query as loadARStatements; the result is set only
        ' when d.Populated is true.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Active", 1)
        Dim dt As DataTable = d.ExecuteDataTable("sptInvoiceTemplateGetList")
        If (d.Populated) Then
            data("invoiceTemplates") = dt
        End If

        ' As in the chargeback summary, no preference or session lists are requested.
        loadModule()
        Return setResponse()

    End Function

    Public Function loadARSalesTax(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' Sales tax analysis needs acct_salestaxanalysis.
        If (MyBase.checkAccess("", 0, "acct_salestaxanalysis") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' @Active is passed as a Boolean here, while the template and security-group queries pass
        ' 1.
        d.AddParameter("@Active", True)
        Dim dt As DataTable = d.ExecuteDataTable("sptSalesTaxGetList")
        If d.Populated Then
            data("salesTax") = dt
        End If

        ' The preference list includes a tax-service switch along with the currency and GL company
        ' settings.
        loadModule("MultiCurrency,UseGLCompany,Customizations,AvalaraEnabled")
        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           Business Development Meeting
'
'-------------------------------------------------------------
    Public Function loadBusinessDevMtg(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' The business development meeting report needs rptCMBusDev.
        If checkAccess("", 0, "rptCMBusDev") = False Then Return setResponseAccessDenied()

        ' getting the list of party contacts
        d.RemoveParameters()
        ' Marketing lists for the company are fetched and set only when d.Populated is true, under
        ' "MarketingList".
        d.AddParameter("@CompanyKey", companyKey)
        Dim marketingList As DataTable = d.ExecuteDataTable("sptMarketingListGetList")
        If d.Populated Then
            data("MarketingList") = marketingList
        End If

        d.RemoveParameters()
        ' spInitLoad is asked for the tActivityType list, with a null @CheckTime. The table it
        ' returns is thrown away.
        d.AddParameter("@List", "tActivityType")
        d.AddParameter("@CheckTime", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.ExecuteDataTable("spInitLoad")
        ' The client only needs to know whether activity types exist, so d.Populated after
        ' spInitLoad is stored as hasTypes.
        data("hasTypes") = d.Populated

        loadModule("Customizations")
        Return setResponse()
    End Function

'-------------------------------------------------------------
'
'           Business Dev Module
'
'-------------------------------------------------------------
    Public Function loadDowngradedOpportunities(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        ' Downgraded opportunities need rptCMDownOpps and load only Customizations.
        If checkAccess("", 0, "rptCMDownOpps") = False Then Return setResponseAccessDenied()

        loadModule("Customizations")
        Return setResponse()
    End Function


'-------------------------------------------------------------
'
'           Financials
'
'-------------------------------------------------------------
    Public Function loadFinancialBS(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_balsheet") = False) Then Return MyBase.setResponseAccessDenied()

        ' RequireClasses and CurrencyID are requested together with the class and GL company
        ' switches for the balance sheet criteria.
        loadModule("MultiCurrency,RequireClasses,UseClass,UseGLCompany,CurrencyID")

        ' load multicurrency rates
        If u.OverrideBlank(permissions.Pref("MultiCurrency"), 0) = 1 Then
            Dim m As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet()
            ' The new request is built from the incoming one, and BalanceDate is set to today's
            ' short date string, so the rates are looked up for today.
            Dim r As New RemoteObjectRequest(request)
            r.addParam("BalanceDate", Today.ToShortDateString)
            Dim rates As ASObject = m.getRevalueRates(r)
            ' CurrentRates and PreviousRates both receive the same Rates entry from the single
            ' getRevalueRates call.
            data.Add("CurrentRates", rates("data")("Rates"))
            data.Add("PreviousRates", rates("data")("Rates"))
            ' PreviousPeriodDate comes from the same revaluation result.
            data.Add("PreviousPeriodDate", rates("data")("PreviousPeriodDate"))

            'get the gl companies
            Dim glCompanies As ArrayList = m.getGLCompanies(companyKey)
            data.Add("GLCompanies", glCompanies)
        End If

        Return setResponse()
    End Function
    Public Function loadFinancialCashFlows(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_statement_cashflow") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("MultiCurrency,UseGLCompany,FirstMonth,Customizations")
        Return setResponse()
    End Function
    Public Function loadFinancialCPLD(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Client P&L detail uses acct_client_gl_pl_ytd, the same right as the monthly client P&L
        ' below.
        If (MyBase.checkAccess("", 0, "acct_client_gl_pl_ytd") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("FirstMonth,UseGLCompany")
        ' getBudgets returns active GL budgets as a lookup list keyed by GLBudgetKey. Here it goes
        ' under GLBudgets; the monthly loader uses the key tGLBudget.
        data.Add("GLBudgets", getBudgets())
        Return setResponse()
    End Function
    Public Function loadFinacialCPLM(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_client_gl_pl_ytd") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("Customizations,UseGLCompany,UseOffice,UseClass,UseDepartment,FirstMonth")

        'grab all budgets
        data.Add("tGLBudget", getBudgets())

        ' Saved view layouts and lookup display data for the FinancialProfitByClientMulti report
        ' are fetched with sendLookup on. Both parts come from the "data" entry of the returned
        ' object.
        Dim plMan As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim r As New RemoteObjectRequest(companyKey, userKey)
        r.addParam("reportID", "FinancialProfitByClientMulti")
        r.addParam("sendLookup", True)
        Dim m As ASObject = plMan.getDynamicViews(r)
        data.Add("lookupDisplay", m("data")("lookupDisplay"))
        ' "views" is added with data.Add. This works because no custom list is queued here, so
        ' loadModule has not written "views" already.
        data.Add("views", m("data")("views"))

        Return setResponse()
    End Function
    Public Function loadFinancialCAPLM(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Campaign P&L monthly shares acct_projectprofit with the project P&L loaders.
        If (MyBase.checkAccess("", 0, "acct_projectprofit") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("Customizations,FirstMonth,ShowInactiveInCriteria,UseOffice,UseGLCompany")

        'DEFAULT DATE RANGE VALUES
        Dim rangeVal As New ASObject
        ' Default report options for the client. viewDate is today, and the start and end bounds
        ' are far apart so the first criteria span a very wide period. reportKey 0 and an empty
        ' reportName mean no saved report is selected, and reportID names CampaignPLMulti.
        rangeVal("viewDate") = Today.ToShortDateString
        rangeVal("StartDate") = New Date(1901, 1, 1)
        rangeVal("EndDate") = New Date(2079, 1, 1)
        rangeVal("reportKey") = 0
        rangeVal("reportName") = ""
        rangeVal("reportID") = "CampaignPLMulti"
        data("reportOptions") = rangeVal

        Return setResponse()
    End Function
    Public Function loadFinancialCashProj(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_cashprojection") = False) Then Return MyBase.setResponseAccessDenied()

        ' Cash projection needs acct_gl_cashprojection.
        loadModule("Customizations,MultiCurrency,UseGLCompany")
        Return setResponse()
    End Function

    Public Function loadFinancialGJ(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' The general journal needs acct_gl_genjournal.
        If (MyBase.checkAccess("", 0, "acct_gl_genjournal") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("Customizations,FirstMonth,UseGLCompany")
        Return setResponse()
    End Function
    Public Function loadFinancialGL(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_genledger") = False) Then Return MyBase.setResponseAccessDenied()

        ' The general ledger asks for ProjectNumStyle and RequireOffice along with the office,
        ' class, department and GL company switches.
        loadModule("Customizations,ProjectNumStyle,RequireOffice,UseClass,UseGLCompany,UseOffice,FirstMonth,UseDepartment")
        Return setResponse()
    End Function
    Public Function loadFinancialMCRealized(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Realized and unrealized currency gains each have their own right but request the same
        ' three preferences.
        If (MyBase.checkAccess("", 0, "acct_gl_mc_realized") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("FirstMonth,MultiCurrency,UseGLCompany")
        Return setResponse()
    End Function
    Public Function loadFinancialMCUnrealized(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_mc_unrealized") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("MultiCurrency,UseGLCompany,FirstMonth")
        Return setResponse()
    End Function

    Public Function loadFinancialOverheadAllocationDetail(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Overhead allocation detail is gated by rptOverheadAllocationDetail.
        If (MyBase.checkAccess("", 0, "rptOverheadAllocationDetail") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("FirstMonth,UseGLCompany,Customizations")
        Return setResponse()
    End Function

    Public Function loadFinancialPL(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_pl_ytd") = False) Then Return MyBase.setResponseAccessDenied()

        ' Queues column sets before loadModule. As a side effect, loadModule also adds
        ' scheduledReports, views and favorites to this response.
        addCustomList("tColumnSet", "columnSets")

        loadModule("UseGLCompany,UseOffice,UseClass,UseDepartment,MultiCurrency,FirstMonth,CurrencyID")

        Dim bsProc As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
        ' BalanceDate falls back to today's short date when the client sends none. PreviousDate
        ' has an empty fallback, which is tested below.
        Dim balDate As String = u.OverrideBlank(parms("BalanceDate"), Today.ToShortDateString)
        Dim prevDate As String = u.OverrideBlank(parms("PreviousDate"), "")

        ' CDate throws on text it cannot read as a date. A malformed BalanceDate ends the call
        ' with an exception instead of a row error.
        Dim dBalDate As Date = CDate(balDate)
        ' The fiscal-year start is worked out from Today and the company, not from the requested
        ' balance date.
        Dim dDateBegin As Date = bsProc.getBeginningDate(Today, companyKey)
        Dim prevPeriodDate As Date

        ' A client-supplied previous date takes priority. Otherwise getPreviousDate computes one
        ' from the balance date for this company.
        If prevDate.Length > 0 Then
            prevPeriodDate = CDate(prevDate)
        Else
            prevPeriodDate = bsProc.getPreviousDate(CDate(balDate), companyKey)
        End If
        data.Add("PreviousPeriodDate", prevPeriodDate)
        data.Add("ThisFiscalYearStart", dDateBegin)

        'get the gl companies
        Dim glCompanies As ArrayList = bsProc.getGLCompanies(companyKey)
        ' GL companies are added whatever the MultiCurrency setting; the trial balance loader adds
        ' them only when MultiCurrency is on.
        data.Add("GLCompanies", glCompanies)

        Return setResponse()
    End Function
    Public Function loadFinancialPPLD(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_projectprofit") = False) Then Return MyBase.setResponseAccessDenied()

        ' Project P&L detail asks for MultiCurrency; the monthly version below does not.
        loadModule("ShowInactiveInCriteria,UseOffice,UseGLCompany,FirstMonth,MultiCurrency")
        Return setResponse()
    End Function
    Public Function loadFinancialPPLM(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_projectprofit") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("Customizations,FirstMonth,ShowInactiveInCriteria,UseOffice,UseGLCompany,ShowProjectManager")

        ' Fetches dynamic views and lookup display for FinancialProfitByProjectMulti, the same way
        ' the client P&L monthly loader does.
        Dim plMan As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim r As New RemoteObjectRequest(companyKey, userKey)
        r.addParam("reportID", "FinancialProfitByProjectMulti")
        r.addParam("sendLookup", True)
        Dim m As ASObject = plMan.getDynamicViews(r)
        data.Add("lookupDisplay", m("data")("lookupDisplay"))
        data.Add("views", m("data")("views"))

        Return setResponse()
    End Function

    Public Function loadFinancialTB(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If (MyBase.checkAccess("", 0, "acct_gl_trailbal") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("MultiCurrency,UseClass,UseGLCompany,Customizations,CurrencyID")

        ' GL companies are sent only when MultiCurrency reads as 1, the same test loadFinancialBS
        ' uses.
        If u.OverrideBlank(permissions.Pref("MultiCurrency"), 0) = 1 Then
            Dim bs As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
            Dim glCompanies As ArrayList = bs.getGLCompanies(companyKey)
            data.Add("GLCompanies", glCompanies)
        End If

        Return setResponse()
    End Function
    Public Function loadFinancialUnclearedTran(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Uncleared transactions need acct_gl_uncleared.
        If (MyBase.checkAccess("", 0, "acct_gl_uncleared") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("UseGLCompany,FirstMonth,Customizations")
        Return setResponse()
    End Function

    Public Function loadFinancialWIP(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' WIP needs acct_projectwip and asks for the GL company, office, customization and
        ' first-month preferences.
        If (MyBase.checkAccess("", 0, "acct_projectwip") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("UseGLCompany,UseOffice,Customizations,FirstMonth")
        Return setResponse()
    End Function

'-------------------------------------------------------------
'
'           Group custom report (always custom)
'
'-------------------------------------------------------------
    Public Function loadSolveLioCustom(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        ' An empty right string is passed, so checkAccess decides access without a named right.
        If (MyBase.checkAccess("", 0, "") = False) Then
            Return MyBase.setResponseAccessDenied()
        End If

        Dim prefs As String = ""
        Dim sess As String = ""

        ' Both lists are empty, so the call is the same as loadModule() with no arguments.
        loadModule(prefs, sess)

        Return setResponse()

    End Function


'-------------------------------------------------------------
'
'    Media 12-3-2014
'-------------------------------------------------------------

    '.............................
    '                 Media BIlling
    '.............................
    Public Function loadMediaBilling(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Media billing uses the media_discrepancy right, the same as the discrepancy report
        ' below.
        If checkAccess("", 0, "media_discrepancy") = False Then Return setResponseAccessDenied()

        loadModule("FirstMonth,ProjectNumStyle,RequireOffice,UseGLCompany,Customizations")
        Return setResponse()
    End Function
    '.............................
    '                 Media Discrepencies
    '.............................
    Public Function loadMediaDiscrepancy(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Shares media_discrepancy with loadMediaBilling but does not ask for ProjectNumStyle or
        ' RequireOffice.
        If checkAccess("", 0, "media_discrepancy") = False Then Return setResponseAccessDenied()

        loadModule("Customizations,FirstMonth,UseGLCompany")
        Return setResponse()
    End Function
    '.............................
    '                 Media Mix Analysis
    '.............................
    Public Function loadMediaMixAnalysis(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Mix analysis and recap each have their own right and request the same three preferences.
        If checkAccess("", 0, "media_mixanalysis") = False Then Return setResponseAccessDenied()

        loadModule("FirstMonth,Customizations,UseGLCompany")
        Return setResponse()
    End Function
    '.............................
    '                 Media Recap 
    '.............................
    Public Function loadMediaRecap(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "media_recap") = False Then Return setResponseAccessDenied()

        loadModule("FirstMonth,Customizations,UseGLCompany")
        Return setResponse()
    End Function

'-------------------------------------------------------------
'
'           Custom Chargeability Rpt 
'           requires a special customization for the account managers
'              Token: concentricChargeabilityRpt 
'-------------------------------------------------------------
    Public Function loadSolroRixChargeablity(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' This report needs a customization-specific right name; without it the call returns
        ' access denied.
        If checkAccess("", 0, "concentricChargeabilityRpt") = False Then Return setResponseAccessDenied()

        ' Only office and department switches are requested; FirstMonth is not.
        loadModule("UseOffice,UseDepartment")
        Return setResponse()
    End Function


    Public Function loadSolroRixClientPL(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' The client and department P&L variants each have their own right and request GL company
        ' and first month.
        If checkAccess("", 0, "concentricClientPLRpt") = False Then Return setResponseAccessDenied()

        loadModule("UseGLCompany,FirstMonth")
        Return setResponse()
    End Function
    '-------------------------------------------------------------
    '
    '           Departmental P & L
    '
    '-------------------------------------------------------------
    Public Function loadSolroRixDepartmentPL(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "concentricDeptPLRpt") = False Then Return setResponseAccessDenied()

        loadModule("UseGLCompany,FirstMonth")
        Return setResponse()
    End Function
'------------------------------------------------
'
'       Farm Equipment Postage Available report
'               This is a special report for one company
'               It is budget exception
'               Internal tracking number:  WJC-1089
'-------------------------------------------------
    Public Function loadFarmPostageAvailableReport(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' A single-company report; only the fiscal first-month preference is loaded.
        If checkAccess("", 0, "farmPostageAvailableReport") = False Then Return setResponseAccessDenied()
        loadModule("FirstMonth")
        Return setResponse()
    End Function
'-------------------------------------------------------------
'
'           Chargeability Summary
'
'-------------------------------------------------------------
    Public Function loadVELTELORChargeabilitySummary(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then Return response

        ' The chargeability summary has its own right; departments are checked after the package
        ' loads.
        If checkAccess("", 0, "veltelorChargeabilitySummary") = False Then Return setResponseAccessDenied()

        loadModule("UseDepartment,UseGLCompany,ShowInactiveInCriteria")

        ' Add departments to packageLookupList 
        ' if there are no active departments, don't show department in the criteria
        Dim dt As DataTable = getDepartments()
        ' useDepartment is True when at least one such department exists. With no rows, the client
        ' hides the department criterion even though UseDepartment was requested.
        data.Add("useDepartment", (dt.Rows.Count > 0))

        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           Project Actuals by Month
'
'-------------------------------------------------------------

    Public Function loadProjectActualsByMonth(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Actuals by month needs proj_actualsbymonth.
        If checkAccess("", 0, "proj_actualsbymonth") = False Then Return setResponseAccessDenied()

        loadModule("MultiCurrency,Customizations,UseGLCompany,UseOffice")
        Return setResponse()
    End Function

'------------------------------------------------------------------
'
'               Project Billable Hours Summary
'
'-------------------------------------------------------------------
    Public Function loadProjectBillableHoursSummary(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Billable hours summary needs bgbBillableHours.
        If checkAccess("", 0, "bgbBillableHours") = False Then Return setResponseAccessDenied()

        loadModule("FirstMonth,UseDepartment")

        ' Add departments to packageLookupList 
        ' if there are no active departments, don't show department in the criteria
        Dim dt As DataTable = getDepartments()
        ' The same department test as the chargeability summary: useDepartment is True only when
        ' getDepartments returns rows.
        data.Add("useDepartment", (dt.Rows.Count > 0))

        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           ProjectBilling Worksheet
'
'-------------------------------------------------------------
    Public Function loadProjectBillingWorksheet(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Same right as loadARBillingWS, with UseGLCompany added to the preferences.
        If checkAccess("", 0, "proj_billingworksheet") = False Then Return setResponseAccessDenied()

        loadModule("MultiCurrency,UseBillingTitles,Customizations,UseGLCompany")
        Return setResponse()
    End Function

'------------------------------------------------------------------
'
'           Billable Dollars
'
'-------------------------------------------------------------------
    Public Function loadProjectBillableDollars(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Billable dollars needs time_billablesummary_dollars.
        If (MyBase.checkAccess("", 0, "time_billablesummary_dollars") = False) Then Return MyBase.setResponseAccessDenied()

        loadModule("MultiCurrency,UseDepartment,UseGLCompany,UseOffice,Customizations")

        ' Add departments to packageLookupList 
        ' if there are no active departments, don't show department in the criteria
        Dim dt As DataTable = getDepartments()
        data.Add("useDepartment", (dt.Rows.Count > 0))

        ' Add offices to packageLookupList 
        ' if there are no active offices, don't show offices in the criteria
        Dim oft As DataTable = getOffices()
        data.Add("useOffice", (oft.Rows.Count > 0))

        'Labor Budgets
        data.Add("laborBudgets", getLaborBudgets())

        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           Billable Hours
'
'-------------------------------------------------------------
    Public Function loadProjectBillableHours(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Both right names go in one comma-separated string to a single checkAccess call. The
        ' exact rule is left to checkAccess.
        If MyBase.checkAccess("", 0, "time_billablesummary_hours,adminsetup_scheduleReports") = False Then Return MyBase.setResponseAccessDenied()

        loadModule("UseDepartment,UseGLCompany,UseOffice,Customizations")

        ' Add departments to packageLookupList 
        ' if there are no active departments, don't show department in the criteria
        Dim dt As DataTable = getDepartments()
        ' Departments, offices and labor budgets are added the same way as in
        ' loadProjectBillableDollars.
        data.Add("useDepartment", (dt.Rows.Count > 0))

        ' Add offices to packageLookupList 
        ' if there are no active offices, don't show offices in the criteria
        Dim oft As DataTable = getOffices()
        data.Add("useOffice", (oft.Rows.Count > 0))

        'Labor Budgets
        data.Add("laborBudgets", getLaborBudgets())

        Return setResponse()

    End Function

'-------------------------------------------------------------
'
'           Project Employee Activity
'
'-------------------------------------------------------------
    Public Function loadProjectEmpActHrs(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Employee activity hours needs admin_employeehours.
        If checkAccess("", 0, "admin_employeehours") = False Then Return setResponseAccessDenied()

        ' UseOffice appears twice in this preference list.
        loadModule("FirstMonth,UseOffice,UseDepartment,UseOffice,UseGLCompany,Customizations")

        ' Add departments to packageLookupList 
        ' if there are no active departments, don't show department in the criteria
        Dim dt As DataTable = getDepartments()
        data.Add("useDepartment", (dt.Rows.Count > 0))

        Return setResponse()
    End Function
'-------------------------------------------------------------
'
'           Project Hourly Realization
'
'-------------------------------------------------------------
    Public Function loadProjectHourlyRealization(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Hourly realization needs acct_projectrealization.
        If checkAccess("", 0, "acct_projectrealization") = False Then Return setResponseAccessDenied()

        loadModule("MultiCurrency,ProjectNumStyle,RequireOffice,Customizations")
        Return setResponse()
    End Function
'-------------------------------------------------------------
'
'           Project Reconciliation Summary
'
'-------------------------------------------------------------
    Public Function loadProjectReconciliationSummary(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "bgbProjectReconciliationSummary") = False Then Return setResponseAccessDenied()

        ' No preferences are requested for the reconciliation summary.
        loadModule()
        Return setResponse()
    End Function

    Public Function loadProjectResourceUtilization(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Resource utilization uses a customization-specific right.
        If MyBase.checkAccess("", 0, "zalvebexProjectResourceUtilization") = False Then Return MyBase.setResponseAccessDenied()

        loadModule("FirstMonth,UseDepartment,UseOffice")

        Return setResponse()

    End Function

    '.........................
    '       Project Summary
    '.........................
    Public Function loadProjectSummaryScoreboard(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' The scoreboard needs proj_projectscoreboard.
        If checkAccess("", 0, "proj_projectscoreboard") = False Then Return setResponseAccessDenied()

        loadModule("FirstMonth,MultiCurrency,Customizations")
        Return setResponse()
    End Function
'.........................
'       Time Productivity
'.........................
    Public Function loadProjectTimeProductivity(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "time_productivity") = False Then Return setResponseAccessDenied()

        ' Time productivity requests nine preferences, including billing titles and RequireOffice.
        loadModule("Customizations,MultiCurrency,ProjectNumStyle,UseOffice,RequireOffice,UseDepartment,UseBillingTitles,FirstMonth,UseGLCompany")
        Return setResponse()

    End Function
    '-------------------------------------------------------------
    '
    '           Budget Analysis..same page as "Campaign Budget Analysis"
    '
    '-------------------------------------------------------------
    Public Function loadProjectBudgetAnalysis(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Budget analysis shares proj_projectsummary with loadProjectRecapAnalysis.
        If checkAccess("", 0, "proj_projectsummary") = False Then Return setResponseAccessDenied()

        loadModule("Customizations,MultiCurrency,ShowInactiveInCriteria,UseGLCompany,UseOffice,RequireProjectType,ProjectNumStyle,FirstMonth,ShowProjectManager")

        ' Dynamic views and lookup display are fetched for ProjectBudgetAnalysis. No custom list
        ' is queued, so the data.Add of "views" does not collide with loadModule.
        Dim plMan As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim r As New RemoteObjectRequest(companyKey, userKey)
        r.addParam("reportID", "ProjectBudgetAnalysis")
        r.addParam("sendLookup", True)
        Dim m As ASObject = plMan.getDynamicViews(r)
        data.Add("lookupDisplay", m("data")("lookupDisplay"))
        data.Add("views", m("data")("views"))

        Return setResponse()

    End Function
    '-------------------------------------------------------------
    '
    '           Campaign Budget Analysis..replaces Budget Analysis in every environment!
    '
    '-------------------------------------------------------------
    Public Function loadCampaignBudgetAnalysis(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        ' Campaign budget analysis is gated by prjviewbudget, not by the proj_projectsummary right
        ' that loadProjectBudgetAnalysis uses.
        If checkAccess("", 0, "prjviewbudget") = False Then Return setResponseAccessDenied()

        ' Asks for CurrencyID and UseClass, which the project budget analysis does not request. It
        ' fetches no dynamic views.
        loadModule("Customizations,MultiCurrency,CurrencyID,ShowInactiveInCriteria,UseClass,UseGLCompany,UseOffice,ShowProjectManager,FirstMonth")

        Return setResponse()

    End Function


'-------------------------------------------------------------
'
'           Recap Analysis
'
'-------------------------------------------------------------
    Public Function loadProjectRecapAnalysis(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If checkAccess("", 0, "proj_projectsummary") = False Then Return setResponseAccessDenied()
        ' Recap analysis needs only first month, department and office switches.
        loadModule("FirstMonth,UseDepartment,UseOffice")
        Return setResponse()

    End Function
'-------------------------------------------------------------
'
'           Office Traffic Retainer
'
'-------------------------------------------------------------
    Public Function loadCyrorenTrafficRetainer(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response
        If checkAccess("", 0, "cyrorenTrafficRpt") = False Then Return setResponseAccessDenied()
        loadModule("FirstMonth")
        ' The company key is sent back as data so the client can use it directly.
        data("companyKey") = companyKey
        Return setResponse()

    End Function
'-------------------------------------------------------------
'
'           Traffic Management
'
'-------------------------------------------------------------
    Public Function loadTrafficProjByPerson(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Each traffic loader has its own tasks or project right; the two by-due-date loaders also
        ' ask for UseDepartment.
        If checkAccess("", 0, "tasks_byUser") = False Then Return setResponseAccessDenied()
        loadModule("Customizations")
        Return setResponse()
    End Function
    Public Function loadTrafficProjPersonByDueDate(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "tasks_byUserDate") = False Then Return setResponseAccessDenied()
        loadModule("UseDepartment,Customizations")
        Return setResponse()

    End Function
    Public Function loadTrafficProjeStatus(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "proj_projectstatus") = False Then Return setResponseAccessDenied()
        loadModule("Customizations")
        Return setResponse()
    End Function
    Public Function loadTrafficProjTasksByDueDate(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "tasks_byDate") = False Then Return setResponseAccessDenied()
        loadModule("UseDepartment,Customizations")
        Return setResponse()
    End Function
    Public Function loadTrafficProjTasksGantt(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        If checkAccess("", 0, "tasks_gantt") = False Then Return setResponseAccessDenied()
        ' The Gantt view asks for ProjectNumStyle, RequireProjectType and ShowInactiveInCriteria
        ' along with offices.
        loadModule("ProjectNumStyle,RequireProjectType,ShowInactiveInCriteria,UseOffice,Customizations")
        Return setResponse()
    End Function

    '% reports /tasks.html
    Public Function loadTrafficProjTasksSetup(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Task setup needs tasks_setup.
        If checkAccess("", 0, "tasks_setup") = False Then Return setResponseAccessDenied()
        loadModule("Customizations,FirstMonth,UseOffice")
        Return setResponse()
    End Function


    '-------------------------------------------------------------
    '
    '           Financial/subsection of Financial Management: Transaction Lists
    '
    '-------------------------------------------------------------
    Public Function loadscrFinancialTBDD(ByVal request As ASObject) As ASObject
        ' No report-specific right is checked; only initRequest and its "usereports" test apply.
        If initRequest(request) = False Then Return response

        loadModule("MultiCurrency,UseDepartment")
        Return setResponse()
    End Function
    '-------------------------------------------------------------
    '
    '           Financial/ General Ledger DrillDown Screen
    '
    '-------------------------------------------------------------
    Public Function loadscrFinancialGLDD(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Checks hasRight with three comma-separated right names in one call, instead of
        ' checkAccess.
        If MyBase.hasRight("gl_journalentry,gl_view_journalentry,acct_gl_pl_ytd") = False Then
            Return MyBase.setResponseAccessDenied()
        End If

        ' Calls packageSetup directly rather than through loadModule. It passes
        ' "adminUserSettings" in the third slot, the preference list fourth and a fixed form key,
        ' and never attaches rights under "init".
        If (Not (loaded("loaded"))) Then
            MyBase.packageSetup(Me.data, "", "adminUserSettings", "MultiCurrency,UseDepartment,UseClass,UseGLCompany,UseOffice,FirstMonth,UseHmrcVat,CurrencyID", "financialGLDrillDown")
        End If

        ' hasMiroNixMonthWorked carries the result of the customization check as a Boolean that is
        ' always set.
        If MyBase.hasCustomization("MiroNixmonthWorked") Then
            data("hasMiroNixMonthWorked") = True
        Else
            data("hasMiroNixMonthWorked") = False
        End If
        'get the gl companies
        Dim bsProc As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
        ' GL companies are always added for the drill-down, whatever the MultiCurrency setting.
        Dim glCompanies As ArrayList = bsProc.getGLCompanies(companyKey)
        data.Add("GLCompanies", glCompanies)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Builds a spreadsheet ImportData formula that fetches the client P&amp;L monthly report as
    ''' CSV from the public API. It uses the caller's API and user tokens and the criteria in
    ''' parms("reportOptions"). Empty criteria are left out of the query string. If either token is
    ''' blank, an error is returned instead of a formula.
    ''' </summary>
    Public Function getGoogleQueryStringForCPLM(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        ' reportOptions is a nested ASObject; every criterion below is read from it rather than
        ' from parms directly.
        Dim reportOptions As ASObject = parms("reportOptions")
        ' "Hours" is the fallback passed for the allocation basis, and allocateBy is tested by its
        ' length before it is appended.
        Dim allocateBy As String = u.OverrideBlank(reportOptions("Allocate"), "Hours")
        ' The start date falls back to the hard-coded value when the client value does not parse.
        ' Assigning the DateTime back to the String uses the current culture's date-time text, so
        ' the URL carries a culture-formatted value and not the raw input.
        Dim startDate As String = "1/1/1900"
        Dim stStartDate As String = CStr(reportOptions("StartDate"))
        Dim dtStartDate As DateTime = CDate(startDate)
        If Not DateTime.TryParse(stStartDate, dtStartDate) Then dtStartDate = CDate(startDate)
        startDate = dtStartDate
        Dim endDate As String = "1/1/2079"
        Dim stEndDate As String = CStr(reportOptions("EndDate"))
        ' dtStartDate is reused to parse the end date. The end bound uses the same
        ' fallback-then-TryParse pattern with its own constant.
        dtStartDate = CDate(endDate)
        If Not DateTime.TryParse(stEndDate, dtStartDate) Then dtStartDate = CDate(endDate)
        endDate = dtStartDate

        Dim glCompanyName As String = u.OverrideBlank(reportOptions("GLCompanyNames"), String.Empty)
        Dim companyType As String = u.OverrideBlank(reportOptions("CompanyTypeName"), String.Empty)
        Dim salesPerson As String = u.OverrideBlank(reportOptions("SalesPersonName"), String.Empty)
        Dim AccountManager As String = u.OverrideBlank(reportOptions("AccountManager"), String.Empty)
        Dim office As String = u.OverrideBlank(reportOptions("Offices"), String.Empty)
        Dim ParentCompanyName As String = u.OverrideBlank(reportOptions("ParentCompanyName"), String.Empty)
        Dim ClassNames As String = u.OverrideBlank(reportOptions("ClassNames"), String.Empty)
        Dim BudgetName As String = u.OverrideBlank(reportOptions("BudgetName"), String.Empty)
        Dim BudgetMonth As String = u.OverrideBlank(reportOptions("BudgetMonth"), String.Empty)
        Dim SubtractCostsBeforeAllocation As String = u.OverrideBlank(reportOptions("SubtractCostsBeforeAllocation"), String.Empty)
        ' The user row supplies the two API tokens that go into the URL.
        Dim userRow As DataRow = f.GetUserRow(userKey)

        ' Or evaluates both sides, so both token columns are read even when the first is already
        ' blank.
        If u.OverrideBlank(userRow("PublicUserToken"), "") = "" Or u.OverrideBlank(userRow("APIAccessToken"), "") = "" Then
            appendError("|0|The API user and company tokens must both be created|", "row")
        Else
            Dim comp As New System.Text.StringBuilder

            ' The formula opens with =ImportData(" and the closing quote and parenthesis are added
            ' by the output parameter at the end.
            comp.Append("=ImportData(""")
            ' The API base is the PublicSiteAddress app setting plus the fixed /api/beta1/reports
            ' path.
            comp.Append((u.GetAppSetting("PublicSiteAddress") & "/api/beta1/reports"))
            ' Tokens and every criterion value go through Uri.EscapeDataString. A GL company named
            ' "A & B" becomes "A%20%26%20B", so spaces and ampersands cannot break the query
            ' string.
            comp.Append(("?APIAccessToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("APIAccessToken")))))
            comp.Append(("&UserToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("PublicUserToken")))))
            comp.Append(("&startDate=" & System.Uri.EscapeDataString(startDate)))
            comp.Append(("&endDate=" & System.Uri.EscapeDataString(endDate)))
            If allocateBy.Length > 0 Then
                comp.Append(("&allocateBy=" & System.Uri.EscapeDataString(allocateBy)))
            End If
            ' Text criteria are added only when non-empty. With only the allocation basis set, the
            ' URL has tokens, dates and allocateBy=Hours, followed by layout, reportID and output.
            If (glCompanyName.Length > 0) Then
                comp.Append(("&glCompany=" & System.Uri.EscapeDataString(glCompanyName)))
            End If
            If (companyType.Length > 0) Then
                comp.Append(("&companyType=" & System.Uri.EscapeDataString(companyType)))
            End If
            If (salesPerson.Length > 0) Then
                comp.Append(("&salesPerson=" & System.Uri.EscapeDataString(salesPerson)))
            End If
            If (AccountManager.Length > 0) Then
                comp.Append(("&accountManager=" & System.Uri.EscapeDataString(AccountManager)))
            End If
            If (office.Length > 0) Then
                comp.Append(("&office=" & System.Uri.EscapeDataString(office)))
            End If
            If (ParentCompanyName.Length > 0) Then
                comp.Append(("&parentCompany=" & System.Uri.EscapeDataString(ParentCompanyName)))
            End If
            If (ClassNames.Length > 0) Then
                comp.Append(("&classID=" & System.Uri.EscapeDataString(ClassNames)))
            End If
            If (BudgetName.Length > 0) Then
                comp.Append(("&budget=" & System.Uri.EscapeDataString(BudgetName)))
            End If
            If (BudgetMonth.Length > 0) Then
                comp.Append(("&budgetMonth=" & System.Uri.EscapeDataString(BudgetMonth)))
            End If
            If (SubtractCostsBeforeAllocation.Length > 0) Then
                comp.Append(("&subtractCosts=" & System.Uri.EscapeDataString(SubtractCostsBeforeAllocation)))
            End If

            ' The layout is the saved report name, read from the lowercase "reportName" key.
            comp.Append(("&layout=" + System.Uri.EscapeDataString(u.OverrideBlank(reportOptions("reportName")))))
            ' reportID is fixed to clientplm, which tells the API which report to run.
            comp.Append(("&reportID=" & "clientplm"))
            ' "csv"")" in VB source yields csv") so the formula ends with output=csv"), closing
            ' both the quoted URL and the ImportData call.
            comp.Append(("&output=" & "csv"")"))
            data.Add("googleString", comp.ToString)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the same kind of ImportData formula as the CPLM version, for the project P&amp;L
    ''' monthly report (reportID projectplm), with project, client, campaign, division and product
    ''' criteria.
    ''' </summary>
    Public Function getGoogleQueryStringForPPLM(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim reportOptions As ASObject = parms("reportOptions")
        Dim allocateBy As String = u.OverrideBlank(reportOptions("Allocate"), "Hours")
        Dim startDate As String = "1/1/1900"
        Dim stStartDate As String = CStr(reportOptions("StartDate"))
        Dim dtStartDate As DateTime = CDate(startDate)
        If Not DateTime.TryParse(stStartDate, dtStartDate) Then dtStartDate = CDate(startDate)
        startDate = dtStartDate
        Dim endDate As String = "1/1/2079"
        Dim stEndDate As String = CStr(reportOptions("EndDate"))
        dtStartDate = CDate(endDate)
        If Not DateTime.TryParse(stEndDate, dtStartDate) Then dtStartDate = CDate(endDate)
        endDate = dtStartDate

        Dim glCompanyName As String = u.OverrideBlank(reportOptions("GLCompanyNames"), String.Empty)
        Dim companyType As String = u.OverrideBlank(reportOptions("CompanyTypeName"), String.Empty)
        ' Two office criteria are read: OfficeName and Offices. Each is appended as its own office
        ' parameter, so the URL can carry office twice.
        Dim office As String = u.OverrideBlank(reportOptions("OfficeName"), String.Empty)
        Dim projectType As String = u.OverrideBlank(reportOptions("ProjectTypeName"), String.Empty)
        Dim projectStaus As String = u.OverrideBlank(reportOptions("ProjectStatusName"), String.Empty)
        Dim ParentCompanyName As String = u.OverrideBlank(reportOptions("ParentCompanyName"), String.Empty)
        Dim ClientName As String = u.OverrideBlank(reportOptions("ClientName"), String.Empty)
        Dim CampaignName As String = u.OverrideBlank(reportOptions("CampaignName"), String.Empty)
        Dim divsionName As String = u.OverrideBlank(reportOptions("DivsionName"), String.Empty)
        Dim productName As String = u.OverrideBlank(reportOptions("ProductName"), String.Empty)
        Dim salesPerson As String = u.OverrideBlank(reportOptions("SalesPersonName"), String.Empty)
        Dim AccountManager As String = u.OverrideBlank(reportOptions("AccountManager"), String.Empty)
        Dim offices As String = u.OverrideBlank(reportOptions("Offices"), String.Empty)
        Dim SubtractCostsBeforeAllocation As String = u.OverrideBlank(reportOptions("SubtractCostsBeforeAllocation"), String.Empty)
        ' Token lookup and the blank-token error are the same as in the CPLM method.
        Dim userRow As DataRow = f.GetUserRow(userKey)

        If u.OverrideBlank(userRow("PublicUserToken"), "") = "" Or u.OverrideBlank(userRow("APIAccessToken"), "") = "" Then
            appendError("|0|The API user and company tokens must both be created|", "row")
        Else
            Dim comp As New System.Text.StringBuilder
            comp.Append("=ImportData(""")
            comp.Append((u.GetAppSetting("PublicSiteAddress") & "/api/beta1/reports"))
            comp.Append(("?APIAccessToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("APIAccessToken")))))
            comp.Append(("&UserToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("PublicUserToken")))))
            comp.Append(("&startDate=" & System.Uri.EscapeDataString(startDate)))
            comp.Append(("&endDate=" & System.Uri.EscapeDataString(endDate)))

            If allocateBy.Length > 0 Then
                comp.Append(("&allocateBy=" & System.Uri.EscapeDataString(allocateBy)))
            End If
            If (glCompanyName.Length > 0) Then
                comp.Append(("&glCompany=" & System.Uri.EscapeDataString(glCompanyName)))
            End If
            If (office.Length > 0) Then
                comp.Append(("&office=" & System.Uri.EscapeDataString(office)))
            End If
            If (projectType.Length > 0) Then
                comp.Append(("&projectType=" & System.Uri.EscapeDataString(projectType)))
            End If
            If (projectStaus.Length > 0) Then
                comp.Append(("&projectStatus=" & System.Uri.EscapeDataString(projectStaus)))
            End If
            If (companyType.Length > 0) Then
                comp.Append(("&companyType=" & System.Uri.EscapeDataString(companyType)))
            End If
            If (ParentCompanyName.Length > 0) Then
                comp.Append(("&parentCompany=" & System.Uri.EscapeDataString(ParentCompanyName)))
            End If
            ' The parameter names are kept exactly as written, including ClientName with a capital
            ' C and clientDivsion, because the API reads them by these names.
            If (ClientName.Length > 0) Then
                comp.Append(("&ClientName=" & System.Uri.EscapeDataString(ClientName)))
            End If
            If (CampaignName.Length > 0) Then
                comp.Append(("&Campaign=" & System.Uri.EscapeDataString(CampaignName)))
            End If
            If (salesPerson.Length > 0) Then
                comp.Append(("&salesPerson=" & System.Uri.EscapeDataString(salesPerson)))
            End If
            If (divsionName.Length > 0) Then
                comp.Append(("&clientDivsion=" & System.Uri.EscapeDataString(divsionName)))
            End If
            If (productName.Length > 0) Then
                comp.Append(("&clientProduct=" & System.Uri.EscapeDataString(productName)))
            End If
            If (AccountManager.Length > 0) Then
                comp.Append(("&accountManager=" & System.Uri.EscapeDataString(AccountManager)))
            End If
            If (offices.Length > 0) Then
                comp.Append(("&office=" & System.Uri.EscapeDataString(offices)))
            End If
            If (SubtractCostsBeforeAllocation.Length > 0) Then
                comp.Append(("&subtractCosts=" & System.Uri.EscapeDataString(SubtractCostsBeforeAllocation)))
            End If
            ' The layout comes from the lowercase "reportName" key, as in the CPLM method.
            comp.Append(("&layout=" + System.Uri.EscapeDataString(u.OverrideBlank(reportOptions("reportName")))))
            comp.Append(("&reportID=" & "projectplm"))
            comp.Append(("&output=" & "csv"")"))
            data.Add("googleString", comp.ToString)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the ImportData formula for the project budget analysis (reportID prjbudanal). Unlike
    ''' the P&amp;L variants, many criteria are added according to a numeric key rather than the
    ''' text's length. Several flags are always written, even when zero.
    ''' </summary>
    Public Function getGoogleQueryStringForPBA(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim reportOptions As ASObject = parms("reportOptions")
        ' Keys are Int16 or Int64. A key of -1 marks "not chosen", and the matching name is
        ' appended only when the key is above -1.
        Dim DateRangeKey As Int16 = u.OverrideBlank(reportOptions("DateRangeKey"), 0)
        Dim GLCompanyKey As Int64 = u.OverrideBlank(reportOptions("GLCompanyKey"), -1)
        Dim ParentClientKey As Int64 = u.OverrideBlank(reportOptions("ParentClientKey"), -1)
        Dim TeamKey As Int64 = u.OverrideBlank(reportOptions("TeamKey"), -1)
        Dim BillingGroupKey As Int64 = u.OverrideBlank(reportOptions("BillingGroupKey"), -1)
        Dim BillingManagerKey As Int64 = u.OverrideBlank(reportOptions("BillingManagerKey"), -1)
        Dim CampaignKey As Int64 = u.OverrideBlank(reportOptions("CampaignKey"), -1)
        Dim ClientDivisionKey As Int64 = u.OverrideBlank(reportOptions("ClientDivisionKey"), -1)
        Dim ClientProductKey As Int64 = u.OverrideBlank(reportOptions("ClientProductKey"), -1)
        ' ProjectKey uses 0 as its fallback and is tested with > 0, unlike the other keys. A
        ' project key of 57 adds projectNumber with the escaped ProjectNumber text.
        Dim ProjectKey As Int64 = u.OverrideBlank(reportOptions("ProjectKey"), 0)
        Dim PlanningProjectKey As Int64 = u.OverrideBlank(reportOptions("PlanningProjectKey"), -1)
        Dim ProjectNumber As String = u.OverrideBlank(reportOptions("ProjectNumber"), String.Empty)
        Dim DateRangeName As String = u.OverrideBlank(reportOptions("DateRangeName"), String.Empty)
        Dim LimitProjectsOnActivty As Int16 = u.OverrideBlank(reportOptions("LimitProjectsOnActivty"), 0)

        Dim StartDate As String = "1/1/1900"
        Dim stStartDate As String = CStr(reportOptions("StartDate"))
        Dim dtStartDate As DateTime = CDate(StartDate)
        ' Start and end dates follow the fallback-and-culture-format pattern of the other formula
        ' builders.
        If Not DateTime.TryParse(stStartDate, dtStartDate) Then dtStartDate = CDate(StartDate)
        StartDate = dtStartDate

        Dim EndDate As String = "1/1/2079"
        Dim stEndDate As String = CStr(reportOptions("EndDate"))
        dtStartDate = CDate(EndDate)
        If Not DateTime.TryParse(stEndDate, dtStartDate) Then dtStartDate = CDate(EndDate)
        EndDate = dtStartDate

        Dim GLCompanyName As String = u.OverrideBlank(reportOptions("GLCompanyName"), String.Empty)
        Dim OfficeName As String = u.OverrideBlank(reportOptions("OfficeNames"), String.Empty)
        Dim PlanningProjectNumber As String = u.OverrideBlank(reportOptions("PlanningProjectNumber"), String.Empty)
        Dim ProjectTypeName As String = u.OverrideBlank(reportOptions("ProjectTypeName"), String.Empty)
        Dim TeamName As String = u.OverrideBlank(reportOptions("TeamName"), String.Empty)
        Dim ProjectStatusName As String = u.OverrideBlank(reportOptions("ProjectStatusNames"), String.Empty)
        Dim ProjectBillingStatus As String = u.OverrideBlank(reportOptions("ProjectBillingStatus"), String.Empty)
        Dim BillingGroup As String = u.OverrideBlank(reportOptions("BillingGroup"), String.Empty)
        Dim BillingGroupName As String = u.OverrideBlank(reportOptions("BillingGroupName"), String.Empty)
        Dim ProjectHasBudgetWarning As Int16 = u.OverrideBlank(reportOptions("ProjectHasBudgetWarning"), 0)
        Dim Active As Int16 = u.OverrideBlank(reportOptions("Active"), -1)
        Dim Closed As Int16 = u.OverrideBlank(reportOptions("Closed"), -1)
        Dim NotClosedBefore As String = String.Empty
        ' NotClosedBefore is parsed only when non-blank. If TryParse fails it sets dtStartDate to
        ' DateTime.MinValue, and that value's text is what gets sent.
        If u.OverrideBlank(reportOptions("NotClosedBefore"), "").Length > 0 Then
            Dim stNotClosedBefore As String = CStr(reportOptions("NotClosedBefore"))
            DateTime.TryParse(stNotClosedBefore, dtStartDate)
            NotClosedBefore = dtStartDate
        End If

        Dim CurrencyID As String = u.OverrideBlank(reportOptions("CurrencyID"), String.Empty)
        Dim ParentCustomerID As String = u.OverrideBlank(reportOptions("ParentCustomerID"), String.Empty)
        Dim ClientNames As String = u.OverrideBlank(reportOptions("ClientNames"), String.Empty)
        Dim CampaignID As String = u.OverrideBlank(reportOptions("CampaignID"), String.Empty)
        Dim DivisionName As String = u.OverrideBlank(reportOptions("DivisionName"), String.Empty)
        Dim ProductName As String = u.OverrideBlank(reportOptions("ProductName"), String.Empty)
        Dim ActiveCampaignsOnly As Int16 = u.OverrideBlank(reportOptions("ActiveCampaignsOnly"), 0)
        Dim AccountManagers As String = u.OverrideBlank(reportOptions("AccountManagers"), String.Empty)
        Dim ProjectManagers As String = u.OverrideBlank(reportOptions("ProjectManagers"), String.Empty)
        Dim BillingManagerName As String = u.OverrideBlank(reportOptions("BillingManagerName"), String.Empty)

        ' Token lookup and the blank-token error are the same as in the other two builders.
        Dim userRow As DataRow = f.GetUserRow(userKey)

        If u.OverrideBlank(userRow("PublicUserToken"), "") = "" Or u.OverrideBlank(userRow("APIAccessToken"), "") = "" Then
            appendError("|0|The API user and company tokens must both be created|", "row")
        Else
            Dim comp As New System.Text.StringBuilder
            comp.Append("=ImportData(""")
            comp.Append((u.GetAppSetting("PublicSiteAddress") & "/api/beta1/reports"))
            comp.Append(("?APIAccessToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("APIAccessToken")))))
            comp.Append(("&UserToken=" & System.Uri.EscapeDataString(u.overrideBlank(userRow("PublicUserToken")))))
            comp.Append(("&startDate=" & System.Uri.EscapeDataString(StartDate)))
            comp.Append(("&endDate=" & System.Uri.EscapeDataString(EndDate)))
            ' limitPOA always appears, as the number from LimitProjectsOnActivty (0 when not
            ' given).
            comp.Append(("&limitPOA=" & LimitProjectsOnActivty.ToString))
            If DateRangeName.Length > 0 Then
                comp.Append(("&dateRangeName=" & System.Uri.EscapeDataString(DateRangeName)))
            End If
            If (ProjectKey > 0) Then
                comp.Append(("&projectNumber=" & System.Uri.EscapeDataString(ProjectNumber)))
            End If
            ' With GLCompanyKey 3 the escaped GLCompanyName is sent. With the fallback -1 the
            ' glCompany parameter is left out even if a name was supplied.
            If (GLCompanyKey > -1) Then
                comp.Append(("&glCompany=" & System.Uri.EscapeDataString(GLCompanyName)))
            End If
            If (OfficeName.Length > 0) Then
                comp.Append(("&offices=" & System.Uri.EscapeDataString(OfficeName)))
            End If
            If (PlanningProjectKey > -1) Then
                comp.Append(("&planningNumber=" & System.Uri.EscapeDataString(PlanningProjectNumber)))
            End If
            If (ProjectTypeName.length > 0) Then
                comp.Append(("&projectTypes=" & System.Uri.EscapeDataString(ProjectTypeName)))
            End If
            If (TeamKey > -1) Then
                comp.Append(("&teamName=" & System.Uri.EscapeDataString(TeamName)))
            End If
            If (ProjectStatusName.Length > 0) Then
                comp.Append(("&projectStatuss=" & System.Uri.EscapeDataString(ProjectStatusName)))
            End If
            If (ProjectBillingStatus.length > 0) Then
                comp.Append(("&projectBillings=" & System.Uri.EscapeDataString(ProjectBillingStatus)))
            End If
            ' A chosen billing group sends both the BillingGroup value and its display name.
            If (BillingGroupKey > -1) Then
                comp.Append(("&billingGroup=" & System.Uri.EscapeDataString(BillingGroup)))
                comp.Append(("&billingGroupName=" & System.Uri.EscapeDataString(BillingGroupName)))
            End If
            ' projectHasBW, active and closed are always included. active and closed fall back to
            ' -1 and projectHasBW to 0 when the client leaves them out.
            comp.Append(("&projectHasBW=" & ProjectHasBudgetWarning.ToString))
            comp.Append(("&active=" & Active.ToString))
            comp.Append(("&closed=" & Closed.ToString))
            If (NotClosedBefore.Length > 0) Then
                comp.Append(("&notClosedBefore=" & System.Uri.EscapeDataString(NotClosedBefore)))
            End If
            If (CurrencyID.Length > 0) Then
                comp.Append(("&currencyID=" & System.Uri.EscapeDataString(CurrencyID)))
            End If
            If (ParentClientKey > -1) Then
                comp.Append(("&parentCompany=" & System.Uri.EscapeDataString(ParentCustomerID)))
            End If
            If (ClientNames.Length > 0) Then
                comp.Append(("&clientNames=" & System.Uri.EscapeDataString(ClientNames)))
            End If
            If (CampaignKey > -1) Then
                comp.Append(("&campaignID=" & System.Uri.EscapeDataString(CampaignID)))
            End If
            ' activeCO is always included, 0 unless the client sets ActiveCampaignsOnly.
            comp.Append(("&activeCO=" & ActiveCampaignsOnly.ToString))

            If (ClientDivisionKey > -1) Then
                comp.Append(("&divisionName=" & System.Uri.EscapeDataString(DivisionName)))
            End If
            If (ClientProductKey > -1) Then
                comp.Append(("&productName=" & System.Uri.EscapeDataString(ProductName)))
            End If
            If (AccountManagers.Length > 0) Then
                comp.Append(("&accountManagers=" & System.Uri.EscapeDataString(AccountManagers)))
            End If

            If (ProjectManagers.Length > 0) Then
                comp.Append(("&projectManagers=" & System.Uri.EscapeDataString(ProjectManagers)))
            End If
            If (BillingManagerKey > -1) Then
                comp.Append(("&billingManager=" & System.Uri.EscapeDataString(BillingManagerName)))
            End If
            ' The layout is read from the capitalised "ReportName" key, unlike the two P&L
            ' builders.
            comp.Append(("&layout=" + System.Uri.EscapeDataString(u.OverrideBlank(reportOptions("ReportName")))))
            comp.Append(("&reportID=" & "prjbudanal"))
            comp.Append(("&output=" & "csv"")"))

            data.Add("googleString", comp.ToString)
        End If

        Return setResponse()
    End Function
'-------------------------------------------------------------
'
'           Dynamic GL
'
'-------------------------------------------------------------
    Public Function loaddynamicGL(ByVal request As ASObject) As ASObject
        ' Sets up the dynamic GL form directly with packageSetup, checking no report-specific
        ' right. The variable names do not match the slots they fill: defReportID holds the
        ' preference list "FirstMonth", in the fourth slot, and formName "dynamicGL" is the form
        ' key.
        If (initRequest(request) = False) Then Return response
        Dim prefs As String = ""
        Dim sess As String = ""
        Dim defReportID As String = "FirstMonth"
        Dim formName As String = "dynamicGL"
        If (Not (loaded("loaded"))) Then
            MyBase.packageSetup(Me.data, prefs, sess, defReportID, formName)

        End If

        Return setResponse()
    End Function


    '--- DYNAMIC REPORTING ------

    Public Function loadDatasets(ByVal request As ASObject) As ASObject
        ' Lists the dynamic-report datasets the user may design against. Each view has a key,
        ' name, group number, group name and description when one exists. A view passes or fails
        ' on security group membership, rights, customizations, an optional filter field and a
        ' non-zero dataset group.
        If (initRequest(request) = False) Then Return response

        Dim reportingManager As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim rights As New GALTEVIO.Framework.Rights(userKey, True)
        Dim viewList As New ArrayList
        Dim reportFilterField As String = u.OverrideBlank(parms("reportFilterField"))

        d.RemoveParameters()
        Dim dr As ASObject = New ASObject
        ' Reads the view keys granted to the user's security group. userKey is joined straight
        ' into the SQL text.
        Dim dtTemp As DataTable = d.ExecuteDataTable(CommandType.Text, "SELECT ViewKey FROM tViewSecurityGroup v (NOLOCK) INNER JOIN tUser u (NOLOCK) on v.SecurityGroupKey = u.SecurityGroupKey WHERE u.UserKey = " & userKey)
        For Each drTemp As DataRow In dtTemp.Rows
            ' Each granted key is stored with a "V" prefix to match the view node names. Key 12
            ' becomes "V12", which matches a view whose nodeName is "V12".
            dr("V" & drTemp("ViewKey")) = True
        Next

        For Each view As ASObject In (reportingManager.views("children"))
            Dim addReport As Boolean = False

            ' Report-type views need a security-group grant, or the user must be an admin. Other
            ' views are shown only when they name a Right that the user holds.
            If view("Type") = "report" Then
                If dr.ContainsKey(view("nodeName")) Or rights.Admin Then addReport = True
            Else
                If view.ContainsKey("Right") Then
                    If hasRight(view("Right")) Then addReport = True
                End If
            End If
            ' A view that names a Customization is dropped when the company lacks it, even if the
            ' rights check passed.
            If ((view.ContainsKey("Customization"))) Then
                If Not hasCustomization(view("Customization")) Then
                    addReport = False
                End If
            End If

            'Only show datasets that list the filter field
            If reportFilterField.length > 0 Then
                ' When a filter field is given, only views whose HideFields text contains it can
                ' stay in. This is a substring test, so a field "Date" also matches "DueDate".
                addReport = False
                If view.ContainsKey("HideFields") Then
                    If (u.OverrideBlank(view("HideFields")).Contains(reportFilterField)) Then
                        addReport = True
                    End If
                End If
            End If

            ' Views with no dataset group, or group 0, never appear.
            If u.OverrideBlank(view("DataSetGroup"), 0) = 0 Then addReport = False

            If addReport Then
                Dim viewRow As New ASObject
                viewRow("ViewKey") = view("nodeName")
                viewRow("Name") = view("Description")

                viewRow("Group") = view("DataSetGroup")
                ' Group numbers are matched as strings "1" to "7". Any other value leaves
                ' GroupName unset.
                Select Case view("DataSetGroup")
                    Case "1"
                        viewRow("GroupName") = "Contact Management"
                    Case "2"
                        viewRow("GroupName") = "Project"
                    Case "3"
                        viewRow("GroupName") = "Traffic"
                    Case "4"
                        viewRow("GroupName") = "Purchasing"
                    Case "5"
                        viewRow("GroupName") = "Billing"
                    Case "6"
                        viewRow("GroupName") = "Financial"
                    Case "7"
                        viewRow("GroupName") = "Other"
                End Select

                Try
                    ' The description is read from the first child's first child innerText. Views
                    ' without that shape throw, which is caught and ignored, so they are listed
                    ' without a Description.
                    viewRow("Description") = view("children")(0)("children")(0)("innerText")
                Catch ex As Exception
                End Try


                viewList.Add(viewRow)
            End If

        Next
        data("views") = viewList

        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates a report record from a dataset view and returns the loaded report package. Graphs
    ''' are created public (Private 0) with type 3. Other reports use the requested type, or 0, and
    ''' are private. The client then asks for the SQL and sends it back for loading.
    ''' </summary>
    Public Function createReport(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response

        ' isGraph falls back to False. Only non-graph requests go through the reportsdesign check.
        Dim isGraph As Boolean = u.OverrideBlank(parms("isGraph"), False)
        Dim rep_type As Integer = 0
        If isGraph Then
            'This is linked from the report edit panel. Dont check rights.
        Else
            If Me.hasRight("reportsdesign") = False Then
                Return setResponseAccessDenied()
            End If
        End If
        Dim reportingManager As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim reportView As ASObject = Nothing
        ' The loop does not stop at a match, so if two views shared a nodeName, the last one would
        ' be used.
        For Each view As ASObject In (reportingManager.views("children"))
            If view("nodeName") = parms("viewKey") Then
                reportView = view
            End If
        Next
        ' An unknown viewKey returns an error without writing anything.
        If reportView Is Nothing Then
            Me.appendError("We could not find the selected dataset")
            Return setResponse()
        End If
        ' rptType is used only when present; otherwise rep_type stays 0.
        If parms("rptType") IsNot Nothing Then
            rep_type = parms("rptType")
        End If

        '------ Create the report record
        d.RemoveParameters()
        ' ReportKey 0 asks sptReportListingUpdateP to insert a new report. The new key is read
        ' from d.ReturnValue afterwards.
        d.AddParameter("@ReportKey", 0)
        ' The view's description is used both as the report name and as the first heading.
        d.AddParameter("@Name", reportView("Description"))
        d.AddParameter("@ReportType", IIf(isGraph, 3, rep_type))
        d.AddParameter("@FieldDefinition", "")
        d.AddParameter("@Private", IIf(isGraph, 0, 1))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        ' Removes the "V" prefix added to view node names, so "V12" is stored as view key 12.
        d.AddParameter("@ViewKey", reportView("nodeName").ToString.Substring(1))

        d.AddParameter("@ReportHeading1", reportView("Description"))
        d.AddParameter("@ReportHeading1Align", 1)
        d.AddParameter("@ReportHeading2", DBNull.Value)
        d.AddParameter("@ReportHeading2Align", 1)
        d.AddParameter("@Orientation", 0)
        ' ReportID and DisplayType are filled only for graphs, with "Bar" as the fallback display
        ' type. Non-graph reports store nulls in both.
        d.AddParameter("@ReportID", IIf(isGraph, u.DBValue(u.OverrideBlank(parms("reportID"))), DBNull.Value))
        d.AddParameter("@GroupByDefinition", "")
        d.AddParameter("@ConditionDefinition", "")
        d.AddParameter("@LockedColumns", 0)
        d.AddParameter("@DefaultReportKey", 0)
        d.AddParameter("@AutoExpandGroups", 1)
        d.AddParameter("@ReportFilter", DBNull.Value)
        d.AddParameter("@GroupBy", 0)
        d.AddParameter("@ShowConditions", 0)
        d.AddParameter("@ReportGroupKey", 0)
        d.AddParameter("@AutoRun", 0)
        d.AddParameter("@Description", DBNull.Value)
        d.AddParameter("@UpdateByKey", userKey)

        d.AddParameter("@DisplayType", IIf(isGraph, u.DBValue(u.OverrideBlank(parms("displayType"), "Bar")), DBNull.Value))
        d.AddParameter("@TabName", u.DBValue(parms("TabName")))
        ' The data target bounds and MaxItemCount are passed whether or not the report is a graph;
        ' 12 is the fallback item count.
        d.AddParameter("@DataTargetUpper", u.overrideBlank(parms("DataTargetUpper"), 0, "", 2))
        d.AddParameter("@DataTargetLower", u.overrideBlank(parms("DataTargetLower"), 0, "", 2))

        d.AddParameter("@MaxItemCount", u.overrideBlank(parms("MaxItemCount"), 12))
        d.AddParameter("@XAxisLabel", u.DBValue(parms("XAxisLabel")))
        d.AddParameter("@YAxisLabel", u.DBValue(parms("YAxisLabel")))

        d.ExecNonQuery("sptReportListingUpdateP")
        ' The return value of the update procedure is taken as the new report key and used for
        ' loadReport below.
        Dim rptKey As Long = d.ReturnValue

        'You need to return the full Report package back to the client so it can create a call to get the SQL
        'THen it will re-send the SQL to LoadReport so it can get processed
        Dim loadReportRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        loadReportRequest.addParam("reportKey", rptKey)
        ' response is replaced by the full package from loadReport before setResponse runs, so the
        ' client gets the report definition it needs for the next round trip.
        response = reportingManager.loadReport(loadReportRequest)

        Return setResponse()

    End Function


'-------------------------------------------------------------
'
'           Labor Budgets
'
'-------------------------------------------------------------
    Public Function getLaborBudgets(ByVal request As ASObject) As ASObject
        ' Remote wrapper that returns the company's labor budgets under "LaborBudgets". The
        ' private overload below does the query.
        If initRequest(request) = False Then Return response
        data("LaborBudgets") = getLaborBudgets()
        Return setResponse()
    End Function
    ''' <summary>
    ''' Shared with the billable loaders, which put the same table under "laborBudgets". The result
    ''' goes into the inherited dt and is also returned.
    ''' </summary>
    Private Function getLaborBudgets() As DataTable
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        dt = d.ExecuteDataTable("sptLaborBudgetGetList")
        Return dt
    End Function

    ''' <summary>
    ''' Queues a list for loadModule. Nothing happens if the constant is already a key or the name
    ''' is already a value. Repeated calls with ("tReport", "customReports") keep a single entry,
    ''' and loadModule can never publish one list twice.
    ''' </summary>
    Private Sub addCustomList(ByVal ListContstant As String, ByVal ListName As String)
        If customLists Is Nothing Then
            customLists = New Hashtable
        End If

        ' Not is applied to each ContainsKey and ContainsValue call, so both tests must come out
        ' negative before the entry is added.
        If Not customLists.ContainsKey(ListContstant) And Not customLists.ContainsValue(ListName) Then
            customLists.Add(ListContstant, ListName)
        End If

    End Sub

    ' used in saleStaxAnalysis
    Public Function getCollectedTotalsWithoutSalesTax(ByVal request As ASObject) As ASObject
        ' Drill-down for the sales tax analysis. The client's filters go straight to
        ' spRptSalesTaxAnalysisDD and the table comes back as CollectedWOSalesTax.
        If (initRequest(request) = False) Then Return response

        Dim dt As New DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@SalesTaxKey", parms("SalesTaxKey"))
        d.AddParameter("@StartDate", parms("StartDate"))
        d.AddParameter("@EndDate", parms("EndDate"))
        d.AddParameter("@ShowCollected", parms("ShowCollected"))
        d.AddParameter("@ShowPaid", parms("ShowPaid"))
        d.AddParameter("@PaidInvoicesOnly", parms("PaidInvoicesOnly"))
        d.AddParameter("@ShowTaxAppliedLinesOnly", parms("ShowTaxAppliedLinesOnly"))
        ' GLCompanyKey falls back to -1. The other filters are passed exactly as the client sent
        ' them.
        d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CurrencyID", parms("CurrencyID"))

        dt = d.ExecuteDataTable("spRptSalesTaxAnalysisDD")
        data("CollectedWOSalesTax") = dt
        Return setResponse()

    End Function

    ''' <summary>
    ''' Recalculates standard time costs for one calendar month of the company. The month is given
    ''' as StartYear and StartMonth. An event is logged, and a negative return value becomes an
    ''' error.
    ''' </summary>
    Public Function recalculateStandardCosts(ByVal request As ASObject) As ASObject
        If (initRequest(request) = False) Then Return response

        ' The range is built as text. With StartMonth 2 and lastDay 28, the start is "<year>-2-01
        ' 00:00:00" and the end is "<year>-2-28 23:59:59", so the whole last day is included.
        Dim theStartYear As String = parms("StartYear") & "-" & parms("StartMonth") & "-01 00:00:00"
        Dim theEndYear = parms("StartYear") & "-" & parms("StartMonth") & "-"
        ' CInt makes a non-numeric StartMonth throw before any database call.
        Dim lastDay As Integer = u.LastDayOfMonth(CInt(parms("StartMonth")), parms("StartYear"))
        Dim theEndDate As String = theEndYear & lastDay.ToString & " 23:59:59"

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@StartDate", theStartYear)
        d.AddParameter("@EndDate", theEndDate)
        d.ExecNonQuery("sptTimeRecalcCost")

        Dim description As String = userName & " recalculated standard costs"

        ' The event is logged before the return value is checked, so a recalculation that returns
        ' a negative value is still recorded.
        f.LogEvent(companyKey, userKey, "System", userKey, "Updated Standard Costs", 0, description)

        ' A negative return value from sptTimeRecalcCost adds error -1 to the response.
        If d.ReturnValue < 0 Then
            appendError(-1, "row")
        End If

        Return setResponse()
    End Function


    '------------------------------------------------------------------
    '
    '           Populates a lookup of available departments
    '
    '-------------------------------------------------------------------
    Private Function getDepartments() As DataTable

        ' DISTINCT with the inner join on users keeps only active departments of this company that
        ' have at least one active user. The company key is joined into the SQL text.
        Dim sql As String = "SELECT DISTINCT d.DepartmentKey, DepartmentName FROM tDepartment d (nolock) " & _
                "INNER JOIN tUser u (nolock) ON d.DepartmentKey = u.DepartmentKey " & _
                "WHERE d.Active = 1 AND u.Active = 1 AND d.CompanyKey = " & companyKey


        dt = d.ExecuteDataTable(CommandType.Text, sql)
        Return dt

    End Function

    '------------------------------------------------------------------
    '
    '           Populates a lookup of available offices
    '
    '-------------------------------------------------------------------
    Private Function getOffices() As DataTable

        ' Offices follow the same rule as departments: active, in this company, and with at least
        ' one active user. OfficeID is returned as well.
        Dim sql As String = "SELECT DISTINCT o.OfficeKey, OfficeName, OfficeID FROM tOffice o (nolock) " & _
                "INNER JOIN tUser u (nolock) ON o.OfficeKey = u.OfficeKey " & _
                "WHERE o.Active = 1 AND u.Active = 1 AND o.CompanyKey = " & companyKey


        dt = d.ExecuteDataTable(CommandType.Text, sql)
        Return dt

    End Function

    '------------------------------------------------------------------
    '
    '           Populates a lookup of available budgets
    '
    '-------------------------------------------------------------------
    Private Function getBudgets() As Array
        ' Only active budgets are fetched. The table is then packaged as a lookup with BudgetName
        ' as the label and GLBudgetKey as the value.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ActiveOnly", 1)
        dt = d.ExecuteDataTable("sptGLBudgetGetList")
        Return WJAPP.Framework.LookupUtils.packageLookupList(dt, "BudgetName", "GLBudgetKey")
    End Function

    ''' <summary>
    ''' Changes privacy and/or owner for several reports at once. Both updates are limited to the
    ''' caller's company. Each runs only when its Change flag in options is 1, and both can run in
    ''' one call.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim options As ASObject = parms("options")
        Dim reportKeys As String = u.OverrideBlank(parms("reportKeys"), "")
        Dim upd As String = ""

        ' keep only numeric report keys
        Dim keyList As New List(Of String)
        ' Each piece is trimmed, parsed as Long and written back from the parsed value, so "12, x
        ' ,007" becomes "12,7". This rebuilt list is what goes into the IN clauses below.
        For Each key As String In reportKeys.Split(","c)
            Dim reportKey As Long
            If Long.TryParse(key.Trim(), reportKey) Then keyList.Add(reportKey.ToString())
        Next
        reportKeys = String.Join(",", keyList)

        ' The chosen privacy goes in as the @IsPrivate parameter, while the company key and key
        ' list are part of the statement text. Rows with ViewKey 2021 are always set to 0,
        ' whatever IsPrivate says.
        If (u.OverrideBlank(options("ChangePrivate"), 0, "") = 1) Then
            'Add any views necessary. Otherwise fail validation because user does not see report in ListReports
            upd = "update tReport set Private = case when ViewKey = 2021 then 0 else @IsPrivate end "
            upd = upd & " where CompanyKey = " & companyKey & " and ReportKey in (" & reportKeys & ")"
            d.RemoveParameters()
            d.AddParameter("@IsPrivate", u.OverrideBlank(options("IsPrivate"), 0, ""))
            d.ExecNonQuery(CommandType.Text, upd, True)
        End If

        ' The owner change sets UserKey on every listed report of this company to the client-given
        ' key, passed as @UserKey.
        If (u.OverrideBlank(options("ChangeOwner"), 0, "") = 1) Then
            upd = "update tReport set UserKey = @UserKey"
            upd = upd & " where CompanyKey = " & companyKey & " and ReportKey in (" & reportKeys & ")"
            d.RemoveParameters()
            d.AddParameter("@UserKey", u.OverrideBlank(options("UserKey"), 0, ""))
            d.ExecNonQuery(CommandType.Text, upd, True)
        End If

        Return setResponse()

    End Function

    Public Function assignGroups(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim reportKeys As Array = parms("reportKeys")
        Dim addGroupKeys As String = u.OverrideBlank(parms("securityGroupKeys"), "")

        ' CLng converts each array element, so a non-numeric entry throws part way through the
        ' loop, after earlier reports have been updated.
        For Each reportKey In reportKeys
            d.RemoveParameters()
            d.AddParameter("@ReportKey", CLng(reportKey))
            d.AddParameter("@MyKeys", addGroupKeys)
            d.ExecNonQuery(CommandType.StoredProcedure, "spRptSecurityGroupInsert", True)
        Next

        Return setResponse()

    End Function
    ''' <summary>
    ''' Returns the company's active security groups, added with addTable under "securityGroups" for
    ''' the assignment UI.
    ''' </summary>
    Public Function getSecurityGroups(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Active", 1)

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptSecurityGroupGetCompanyList")
        addTable(dt, "securityGroups")

        Return setResponse()
    End Function

End Class
End Namespace
