' Builds client statements in one of two layouts. Type 1 gives an aging statement; any other Type
' gives a running-balance statement that also carries a summary aging view. The run method reads
' request parameters, calls stored procedures through the shared DB object, and hands the
' resulting DataView to rptARStatement or rptARStatementRunningBalance. When a SelectedClients
' array is supplied, each client is queried and rendered on its own, and the pages are merged into
' one exported document. Otherwise one query covers the request and its rows are rendered,
' rendered with the file details moved into a clientReport entry, or turned into a per-client
' email list. Exceptions are caught and recorded through appendError, and the result is returned
' through setResponse.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
''' <summary>
''' Report handler built on StandardReportBase. run calls initReport first and stops if it returns
''' False, so the inherited parms, response, rpt, dv, companyKey, userKey and culture are only used
''' after that call.
''' </summary>
Public Class ARClientStatements
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    ''' <summary>
    ''' Data access object shared by every query in run. Each command first calls RemoveParameters
    ''' and then adds its own list, and AutoCloseConnection is switched off while the temporary
    ''' campaign table has to stay alive. Keep both patterns when adding a query.
    ''' </summary>
    Private DB As GALTEVIO.Framework.DAL = d

    ''' <summary>
    ''' Returns setResponse on every path except a failed initReport, which returns response
    ''' directly.
    ''' </summary>
    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initReport(request) Then Return response
        reportName = "ARClientStatements"

        ' Session for the current user. Only its UseGLCompanies flag is read: it decides whether
        ' @GLCompanyKey gets the GLCompanyKey parameter (default 0) or -1 in every procedure call
        ' below.
        Dim s As New GALTEVIO.Framework.DBSession
        s.Load("user", userKey, False)

        ' SelectedClients decides the mode. When present, each element is queried and rendered
        ' separately. When absent, a single query driven by the ClientKey parameter feeds one
        ' report.
        Dim lvCompanies As System.Array = parms("SelectedClients")
        Dim lsCampaignKeys As String = OverrideBlank(parms("CampaignKeys"), "")
        Dim liType As Integer = OverrideBlank(parms("Type"), 0)
        Dim ldv As DataView = Nothing
        ' Aging bucket boundaries in days, with defaults of 30, 60 and 90. The same three values
        ' go to the procedures as @Days1 to @Days3 and to the report's Period1 to Period3
        ' properties.
        Dim liPeriod1 As Integer = OverrideBlank(parms("Period1"), 30)
        Dim liPeriod2 As Integer = OverrideBlank(parms("Period2"), 60)
        Dim liPeriod3 As Integer = OverrideBlank(parms("Period3"), 90)
        ' Passed to whichever report class is built, in every mode.
        Dim lbShowProjectName As Boolean = OverrideBlank(parms("ShowProjectName"), False)
        Dim lsForeignCurrencyID As String = OverrideBlank(parms("CurrencyID"), "")

        Dim lsSQL As String
        Dim lbRemoveCurrencyFormats As Boolean
        Dim liShowCurrencySymbols As Short
        ' Reads the company's ShowCurrencySymbols preference. isnull turns a stored NULL into 1,
        ' and If(...,1) gives 1 when ExecScalar returns Nothing, so symbols are removed on this
        ' test only when the stored value is 0.
        lsSQL = ("Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock)" & " where CompanyKey = " & companyKey)
        DB.RemoveParameters()
        liShowCurrencySymbols = If(DB.ExecScalar(CommandType.Text, lsSQL), 1)

        ' Currency formats are dropped when any of three tests holds: a CurrencyID was requested,
        ' the preference is 0, or the culture is 14337. For example, a blank CurrencyID,
        ' preference 1 and culture 1033 leave the flag False. All three tests are evaluated,
        ' because Or does not short-circuit.
        If lsForeignCurrencyID.Length > 0 Or liShowCurrencySymbols = 0 Or OverrideBlank(permissions.Culture, 1033, "") = 14337 Then
            lbRemoveCurrencyFormats = True
        End If

        ' Only matters in the running-balance path without SelectedClients. There it skips the
        ' aging query and leaves ldv as Nothing for the report.
        Dim lbClientsOnly As Boolean = OverrideBlank(parms("ClientsOnly"), False)

        'If we ara a Campaign report, we will need to make a temp table of the selected campaigns 
        Dim larCampaignKeys() As String
        Dim liCampaignKey As Long
        Dim liCampaignKeysIndex As Integer
        Dim lbPopulated As Boolean
        ' The connection is kept open from here so that the #CampaignKeys temporary table
        ' survives, since SQL Server scopes such a table to the session. The batch loop sets the
        ' flag back to True after its first client's queries.
        DB.AutoCloseConnection = False

        DB.RemoveParameters()
        ' Created even when no campaign keys are given, in which case it exists empty. Nothing in
        ' run reads it directly.
        DB.ExecNonQuery(CommandType.Text, "CREATE TABLE #CampaignKeys (CampaignKey int NULL)", True)

        If lsCampaignKeys <> "" Then
            ' CampaignKeys is a comma-separated list. Each entry goes through OverrideBlank with
            ' default 0 and is inserted only if the result is not negative. For "5,-2,8", rows 5
            ' and 8 are inserted and -2 is skipped.
            larCampaignKeys = lsCampaignKeys.Split(",")

            For liCampaignKeysIndex = 0 To larCampaignKeys.Length - 1
                liCampaignKey = OverrideBlank(larCampaignKeys(liCampaignKeysIndex), 0)
                If liCampaignKey >= 0 Then
                    DB.RemoveParameters()
                    DB.ExecNonQuery(CommandType.Text, "INSERT INTO #CampaignKeys (CampaignKey) VALUES (" & liCampaignKey.ToString & ")", True)
                End If
            Next

        End If
        Try
            ' Batch mode. Each element is indexed by "ClientKey", so the array must hold
            ' dictionary-like objects that carry that key.
            If Not lvCompanies Is Nothing Then
                ' In this branch rpt is a blank SectionReport that only collects pages from the
                ' per-client reports; it gets no data source of its own.
                rpt = New GrapeCity.ActiveReports.SectionReport
                reportName = "ARClientStatements"
                ' If an exception is raised for one client, the loop stops. The message is
                ' recorded by appendError, exportOnly is skipped, and data.Add and setResponse
                ' below still run.
                Try
                    For liCompanyIndex As Long = 0 To lvCompanies.Length - 1
                        Dim loCompany As Object = lvCompanies(liCompanyIndex)
                        Dim lrpt As Object = Nothing

                        ' Type 1 runs the aging query for this one client as of AsOfDate, with
                        ' SummaryOnly 0 and AdvBillMultiplier -1. @ClassKey and @ARAccountKey are
                        ' always NULL.
                        If liType = 1 Then
                            DB.RemoveParameters()
                            DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                            DB.AddParameter("@AsOfDate", SqlDbType.DateTime, DBValue(parms("AsOfDate")))
                            DB.AddParameter("@ClientKey", SqlDbType.Int, loCompany("ClientKey"))
                            DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                            DB.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
                            DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                            DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                            DB.AddParameter("@AdvBill", SqlDbType.TinyInt, OverrideBlank(parms("AdvBill"), 0))
                            DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                            DB.AddParameter("@AgingDateOption", SqlDbType.TinyInt, OverrideBlank(parms("AgingDateOption"), 1))
                            DB.AddParameter("@OlderThan", 0)
                            DB.AddParameter("@ARAccountKey", DBNull.Value)
                            DB.AddParameter("@Days1", liPeriod1)
                            DB.AddParameter("@Days2", liPeriod2)
                            DB.AddParameter("@Days3", liPeriod3)
                            DB.AddParameter("@SummaryOnly", 0)
                            If s.UseGLCompanies Then
                                DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                            Else
                                DB.AddParameter("@GLCompanyKey", -1)
                            End If
                            DB.AddParameter("@AdvBillMultiplier", SqlDbType.Int, CObj(-1))
                            DB.AddParameter("@UserKey", userKey)
                            DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                            DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                            DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                            ' lbPopulated is read right after each main query, so it reflects that
                            ' call and not any aging call that follows it.
                            dv = DB.ExecuteDataView("spRptInvoiceAging")
                            lbPopulated = DB.Populated
                            ' In batch mode this sort only stands when no rows came back. When
                            ' rows exist, it is replaced by the ClientID sort further down.
                            If OverrideBlank(parms("GroupByProject"), 0) = 1 Then dv.Sort = "ClientName, ProjectNumber, DueDate"
                        Else

                            ' Other types fetch running-balance transactions for this client
                            ' between StartDate and EndDate.
                            DB.RemoveParameters()
                            DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                            DB.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
                            DB.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
                            DB.AddParameter("@ClientKey", SqlDbType.Int, loCompany("ClientKey"))
                            DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                            DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                            DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                            DB.AddParameter("@IncludeZeroBal", SqlDbType.TinyInt, OverrideBlank(parms("IncludeZeroBal"), 0))
                            If s.UseGLCompanies Then
                                DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                            Else
                                DB.AddParameter("@GLCompanyKey", -1)
                            End If
                            DB.AddParameter("@UserKey", userKey)
                            DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                            DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                            DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                            DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                            dv = DB.ExecuteDataView("spRptStatementRunningBalance")
                            lbPopulated = DB.Populated

                            ' For the aging piece of the running balance report, we have to always get the aging balances as of the user specified statement date.
                            ' So, run that aging portion here and pass the data separately to the report.
                            DB.RemoveParameters()
                            DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                            ' Unlike the Type 1 aging call, @AsOfDate takes EndDate, AdvBill is
                            ' forced to 0 and SummaryOnly to 1. The result goes to ldv rather than
                            ' dv and leaves lbPopulated alone, so an empty aging result does not
                            ' stop the statement from printing.
                            DB.AddParameter("@AsOfDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
                            DB.AddParameter("@ClientKey", SqlDbType.Int, loCompany("ClientKey"))
                            DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                            DB.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
                            DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                            DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                            DB.AddParameter("@AdvBill", SqlDbType.TinyInt, CObj(0))
                            DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                            DB.AddParameter("@AgingDateOption", SqlDbType.TinyInt, OverrideBlank(parms("AgingDateOption"), 1))
                            DB.AddParameter("@OlderThan", 0)
                            DB.AddParameter("@ARAccountKey", DBNull.Value)
                            DB.AddParameter("@Days1", liPeriod1)
                            DB.AddParameter("@Days2", liPeriod2)
                            DB.AddParameter("@Days3", liPeriod3)
                            DB.AddParameter("@SummaryOnly", 1)
                            If s.UseGLCompanies Then
                                DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                            Else
                                DB.AddParameter("@GLCompanyKey", -1)
                            End If
                            DB.AddParameter("@UserKey", userKey)
                            DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                            DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                            DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                            ldv = DB.ExecuteDataView("spRptInvoiceAging")

                        End If

                        ' Restored once this client's queries have run. It stays True for every
                        ' later pass, so only the first pass runs with the flag off.
                        DB.AutoCloseConnection = True

                        ' lrpt stays Nothing when the main query returned no rows, so that client
                        ' contributes no pages.
                        If lbPopulated Then

                            If liType = 1 Then
                                lrpt = New rptARStatement
                                lrpt.msAsOfDate = (FormatDate(OverrideBlank(parms("AsOfDate")), culture))

                                lrpt.msForeignCurrencyID = (lsForeignCurrencyID)
                                lrpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                                lrpt.mbShowProjectName = (lbShowProjectName)

                                ' For batch Type 1 with GroupByProject 1, the view is resorted by
                                ' ClientID instead of ClientName. For example, client "B" with ID
                                ' 1 and client "A" with ID 2 print in ID order: 1, then 2.
                                If OverrideBlank(parms("GroupByProject"), 0) = 1 Then dv.Sort = "ClientID, ProjectNumber, DueDate"
                            Else
                                ' Running-balance rows always use this order, whatever
                                ' GroupByProject is.
                                dv.Sort = "ClientName, Sort, TranDate, TranSort, TranRef"

                                lrpt = New rptARStatementRunningBalance
                                lrpt.mbShowProjectName = (lbShowProjectName)
                                lrpt.msAsOfDate = (FormatDate(OverrideBlank(parms("EndDate")), culture))

                                lrpt.msForeignCurrencyID = (lsForeignCurrencyID)
                                lrpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                                ' The summary aging view from the second query reaches the report
                                ' through mdvAging, separate from its DataSource.
                                lrpt.mdvAging = (ldv)
                            End If
                            lrpt.InvoiceTemplateKey = (OverrideBlank(parms("InvoiceTemplateKey"), 0))
                            lrpt.miGroupByProject = (OverrideBlank(parms("GroupByProject"), 0))
                            lrpt.Period1 = (liPeriod1)
                            lrpt.Period2 = (liPeriod2)
                            lrpt.Period3 = (liPeriod3)
                            lrpt.DataSource = (dv)
                        End If
                        ' Each client report is run by itself through runOnly, and its pages are
                        ' then appended to the combined rpt. exportOnly produces the single output
                        ' only after every client is done, and only when no error was recorded.
                        runOnly(lrpt)
                        If Not lrpt Is Nothing Then
                            rpt.Document.Pages.AddRange(lrpt.Document.Pages)
                        End If
                    Next
                    If Not errorsExist Then exportOnly()
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try

                ' Echoes the selected clients back under "Printed".
                data.Add("Printed", lvCompanies)
                Return setResponse()
            Else

                ' AR Invoice Report
                If liType = 1 Then
                    ' Single-query mode. ClientKey comes from parms with fallback -1 rather than
                    ' from a selected client, so one result set can hold rows for several clients.
                    ' The other parameters match the batch Type 1 call.
                    DB.RemoveParameters()
                    DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    DB.AddParameter("@AsOfDate", SqlDbType.DateTime, DBValue(parms("AsOfDate")))
                    DB.AddParameter("@ClientKey", SqlDbType.Int, DBValue(parms("ClientKey"), -1))
                    DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                    DB.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
                    DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                    DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                    DB.AddParameter("@AdvBill", SqlDbType.TinyInt, OverrideBlank(parms("AdvBill"), 0))
                    DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                    DB.AddParameter("@AgingDateOption", SqlDbType.TinyInt, OverrideBlank(parms("AgingDateOption"), 1))
                    DB.AddParameter("@OlderThan", 0)
                    DB.AddParameter("@ARAccountKey", DBNull.Value)
                    DB.AddParameter("@Days1", liPeriod1)
                    DB.AddParameter("@Days2", liPeriod2)
                    DB.AddParameter("@Days3", liPeriod3)
                    DB.AddParameter("@SummaryOnly", 0)
                    If s.UseGLCompanies Then
                        DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                    Else
                        DB.AddParameter("@GLCompanyKey", -1)
                    End If
                    DB.AddParameter("@AdvBillMultiplier", SqlDbType.Int, CObj(-1))
                    DB.AddParameter("@UserKey", userKey)
                    DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                    DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                    DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                    dv = DB.ExecuteDataView("spRptInvoiceAging")
                    lbPopulated = DB.Populated
                    If OverrideBlank(parms("GroupByProject"), 0) = 1 Then dv.Sort = "ClientName, ProjectNumber, DueDate"
                Else

                    DB.RemoveParameters()
                    DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    DB.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
                    DB.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
                    DB.AddParameter("@ClientKey", SqlDbType.Int, DBValue(parms("ClientKey"), -1))
                    DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                    DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                    DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                    DB.AddParameter("@IncludeZeroBal", SqlDbType.TinyInt, OverrideBlank(parms("IncludeZeroBal"), 0))
                    If s.UseGLCompanies Then
                        DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                    Else
                        DB.AddParameter("@GLCompanyKey", -1)
                    End If
                    DB.AddParameter("@UserKey", userKey)
                    DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                    DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                    DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                    DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                    dv = DB.ExecuteDataView("spRptStatementRunningBalance")
                    lbPopulated = DB.Populated

                    ' Without ClientsOnly, the summary aging is fetched exactly as in batch mode.
                    ' With it, ldv stays Nothing and the report gets no aging view.
                    If Not lbClientsOnly Then
                        DB.RemoveParameters()
                        DB.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                        DB.AddParameter("@AsOfDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
                        DB.AddParameter("@ClientKey", SqlDbType.Int, DBValue(parms("ClientKey"), -1))
                        DB.AddParameter("@ParentClientKey", SqlDbType.Int, DBValue(parms("ParentClientKey"), -1))
                        DB.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
                        DB.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms("ProjectKey"), -1))
                        DB.AddParameter("@PostStatus", SqlDbType.TinyInt, OverrideBlank(parms("PostStatus"), 0))
                        DB.AddParameter("@AdvBill", SqlDbType.TinyInt, CObj(0))
                        DB.AddParameter("@Receipts", SqlDbType.TinyInt, OverrideBlank(parms("Receipts"), 0))
                        DB.AddParameter("@AgingDateOption", SqlDbType.TinyInt, OverrideBlank(parms("AgingDateOption"), 1))
                        DB.AddParameter("@OlderThan", 0)
                        DB.AddParameter("@ARAccountKey", DBNull.Value)
                        DB.AddParameter("@Days1", liPeriod1)
                        DB.AddParameter("@Days2", liPeriod2)
                        DB.AddParameter("@Days3", liPeriod3)
                        DB.AddParameter("@SummaryOnly", 1)
                        If s.UseGLCompanies Then
                            DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("GLCompanyKey"), 0))
                        Else
                            DB.AddParameter("@GLCompanyKey", -1)
                        End If
                        DB.AddParameter("@UserKey", userKey)
                        DB.AddParameter("@AccountManager", SqlDbType.Int, DBValue(parms("AccountManagerKey"), 0))
                        DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")))
                        DB.AddParameter("@ExcludeRevInvoices", SqlDbType.TinyInt, OverrideBlank(parms("ExcludeRevInvoices"), 0))
                        ldv = DB.ExecuteDataView("spRptInvoiceAging")
                    End If
                End If
                ' Three outputs are checked in order: an email list when EmailEachClient is 1, a
                ' single file wrapped in clientReport when SendEachClient is 1, and otherwise a
                ' normal render. If both flags are 1, only the email list is built.
                If lbPopulated Then
                    If OverrideBlank(parms("EmailEachClient"), 0) = 1 Then
                        'ARClientStatements must be email.
                        Dim larr As New ArrayList
                        Dim ldrv As DataRowView
                        Dim lht As New Hashtable

                        ' Collects the distinct ClientKey values from the rows. Hashtable
                        ' enumeration order is not row order, so the list built below does not
                        ' follow the sort of dv.
                        For Each ldrv In dv
                            If Not lht.Contains(ldrv("ClientKey")) Then
                                lht.Add(ldrv("ClientKey"), "")
                            End If
                        Next

                        For Each larrItem As DictionaryEntry In lht
                            Dim lht_item As ASObject

                            ' The company row supplies the ID and name. The same variable is then
                            ' reused for the contact's user row.
                            Dim ldrCompany As DataRow = GetCompanyRow(larrItem.Key)
                            Dim lsCompanyCustomerID As String = OverrideBlank(ldrCompany("CustomerID"))
                            Dim lsCompanyName As String = OverrideBlank(ldrCompany("CompanyName"))
                            Dim lsClientName As String = OverrideBlank(ldrCompany("CustomerID")) & " - " & OverrideBlank(ldrCompany("CompanyName"))
                            Dim lsToEmail As String
                            Dim lsToName As String
                            Dim lsInvoiceEmails() As String
                            Dim email As String

                            ' The contact is BillingEmailContact if set, otherwise PrimaryContact,
                            ' otherwise 0; the nested OverrideBlank calls give that precedence.
                            ' When GetUserRow returns Nothing, the name and email are left empty.
                            Dim llToEmail As Long = OverrideBlank(ldrCompany("BillingEmailContact"), OverrideBlank(ldrCompany("PrimaryContact"), 0))
                            ldrCompany = GetUserRow(llToEmail)

                            If Not ldrCompany Is Nothing Then
                                lsToName = OverrideBlank(ldrCompany("UserName"))
                                lsToEmail = OverrideBlank(ldrCompany("Email"))

                                ' InvoiceEmails holds "|"-separated entries. For each one, the
                                ' second colon-separated part is trimmed and appended after a ";".
                                ' For example, a user email e0 with InvoiceEmails "a:e1|b: e2"
                                ' yields "e0;e1;e2". An empty field splits into one empty string,
                                ' which the first-element test skips.
                                lsInvoiceEmails = Split(OverrideBlank(ldrCompany("InvoiceEmails")), "|")
                                If lsInvoiceEmails(0) <> "" Then
                                    For Each email In lsInvoiceEmails
                                        Dim lsEmail() As String = Split(email, ":")
                                        lsToEmail = lsToEmail & ";" & lsEmail(1).Trim
                                    Next
                                End If
                            Else
                                lsToName = ""
                                lsToEmail = ""
                            End If

                            ' Each entry starts selected, with Sent and Printed at 0. The list is
                            ' returned under "reports" instead of a rendered file, so no report
                            ' runs in this branch.
                            lht_item = New ASObject
                            lht_item.Add("ASC_Selected", 1)
                            lht_item.Add("ClientKey", larrItem.Key)
                            lht_item.Add("ClientID", lsCompanyCustomerID)
                            lht_item.Add("ClientName", lsCompanyName)
                            lht_item.Add("ClientFullName", lsClientName)
                            lht_item.Add("ContactName", lsToName)
                            lht_item.Add("ContactEmail", lsToEmail)
                            lht_item.Add("Sent", 0)
                            lht_item.Add("Printed", 0)
                            larr.Add(lht_item)
                        Next

                        response.Add("reports", larr.ToArray)

                    ElseIf OverrideBlank(parms("SendEachClient"), 0) = 1 Then

                        ' initReport is called a second time before the single report is built,
                        ' and its return value is ignored here.
                        initReport(request)

                        If liType = 1 Then
                            rpt = New rptARStatement
                            rpt.msAsOfDate = (FormatDate(OverrideBlank(parms("AsOfDate")), culture))
                            rpt.msForeignCurrencyID = (lsForeignCurrencyID)
                            rpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                            rpt.mbShowProjectName = (lbShowProjectName)
                        Else
                            dv.Sort = "ClientName, Sort, TranDate, TranSort, TranRef"
                            rpt = New rptARStatementRunningBalance
                            rpt.mbShowProjectName = (lbShowProjectName)
                            rpt.msAsOfDate = (FormatDate(OverrideBlank(parms("EndDate")), culture))
                            rpt.msForeignCurrencyID = (lsForeignCurrencyID)
                            rpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                            rpt.mdvAging = (ldv)
                        End If
                        rpt.InvoiceTemplateKey = (OverrideBlank(parms("InvoiceTemplateKey"), 0))
                        rpt.miGroupByProject = (OverrideBlank(parms("GroupByProject"), 0))
                        rpt.Period1 = (liPeriod1)
                        rpt.Period2 = (liPeriod2)
                        rpt.Period3 = (liPeriod3)
                        rpt.DataSource = (dv)

                        ' After runReport, the fileName and fileQS it leaves in response are
                        ' repackaged into clientReport below.
                        runReport()

                        If Not errorsExist Then
                            Dim lht As New ASObject
                            ' FileName gets the report_files/ prefix. ClientKey is the request's
                            ' ClientKey, not a key taken from the rows.
                            lht.Add("FileName", "report_files/" & response("fileName"))
                            lht.Add("FileQS", response("fileQS"))
                            lht.Add("ClientKey", parms("ClientKey"))
                            response.Add("clientReport", lht)
                        End If

                        ' Removed whether or not an error occurred, so from here on response holds
                        ' these values only inside clientReport.
                        response.Remove("fileName")
                        response.Remove("fileQS")
                    Else

                        If liType = 1 Then
                            rpt = New rptARStatement
                            rpt.msAsOfDate = (FormatDate(OverrideBlank(parms("AsOfDate")), culture))
                            rpt.msForeignCurrencyID = (lsForeignCurrencyID)
                            rpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                            rpt.mbShowProjectName = (lbShowProjectName)
                            ' GroupByProject sorts by ClientName here, matching the sort set right
                            ' after the aging call.
                            If OverrideBlank(parms("GroupByProject"), 0) = 1 Then dv.Sort = "ClientName, ProjectNumber, DueDate"
                        Else
                            dv.Sort = "ClientName, Sort, TranDate, TranSort, TranRef"
                            rpt = New rptARStatementRunningBalance
                            rpt.msAsOfDate = (FormatDate(OverrideBlank(parms("EndDate")), culture))
                            rpt.msForeignCurrencyID = (lsForeignCurrencyID)
                            rpt.mbRemoveCurrencyFormats = (lbRemoveCurrencyFormats)
                            rpt.mbShowProjectName = (lbShowProjectName)
                            rpt.mdvAging = (ldv)
                        End If
                        rpt.InvoiceTemplateKey = (OverrideBlank(parms("InvoiceTemplateKey"), 0))
                        rpt.miGroupByProject = (OverrideBlank(parms("GroupByProject"), 0))
                        rpt.Period1 = (liPeriod1)
                        rpt.Period2 = (liPeriod2)
                        rpt.Period3 = (liPeriod3)
                        rpt.DataSource = (dv)
                        ' The report is only rendered when no error has been recorded so far.
                        If Not errorsExist Then runReport()
                    End If

                Else
                    ' An empty result records "No Data Found" and produces neither a file nor an
                    ' email list.
                    appendError("No Data Found", "row")
                End If
            End If
        Catch ex As Exception
            ' Catches any exception raised from the Try onward that is not caught by the batch
            ' loop's own handler. The message goes through appendError and setResponse still runs;
            ' the campaign table steps above sit outside this Try.
            appendError(ex.Message, "row")
        End Try

        Return setResponse()
    End Function
End Class
End Namespace
