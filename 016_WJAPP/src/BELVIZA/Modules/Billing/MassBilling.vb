' Computes unbilled totals for a mass billing screen by running stored procedures through a shared
' data access command and returning the results in a response object. Each public method follows
' the same order: initRequest gates the work, the command's parameters are cleared and rebuilt, a
' procedure runs with a timeout of 1200, and the results go into data before setResponse builds
' the reply. The two amount methods turn the caller's currencyRates array into a lookup table.
' Depending on the command's ReturnValue, they then either sum the row amounts themselves and
' store the total through sptCacheUpdate for 60 minutes, or read one precomputed amount.
' loadRetainer returns the whole retainer table and caches the plain sum of its amounts.
Imports System.Runtime.Remoting.Contexts
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Extensions
Imports GALTEVIO.Data.Command
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Billing

    Partial Public Class MassBilling : Inherits GALTEVIO.Framework.RemoteObjectHandler
        ''' <summary>
        ''' All three methods reach the data layer through this property, and each one calls
        ''' RemoveParameters before adding its own parameters. Parameters left from an earlier call
        ''' therefore never reach the next procedure.
        ''' </summary>
        Private ReadOnly Property command As GALTEVIO.Framework.DAL
            Get
                Return d
            End Get
        End Property


        ''' <summary>
        ''' Puts one number under UnbilledAmount: the unbilled total of campaign rows from
        ''' spMassBillingGetCampaignFF. Only the as-of date, the media flags, OpenOrdersOnly and
        ''' IncludeOHClients come from search. No Try block surrounds this work, so a failing call
        ''' leaves the method by exception instead of going through appendError.
        ''' </summary>
        Public Function loadCampaignFFUnbilledAmount(ByVal request As ASObject) As ASObject
            Const FUNCTION_NAME As String = "loadCampaignFFUnbilledAmount"
            If Me.initRequest(request, True, False) Then
                Dim search As ASObject = CType(Me.parms("search"), ASObject)
                Dim currencyRates As Array = CType(parms("currencyRates"), Array)
                ' Maps each CurrencyID to its ExchangeRate so that the row loop below can convert
                ' foreign amounts with one lookup.
                Dim currencyRateTable As Hashtable = New Hashtable()
                For Each rate As ASObject In currencyRates
                    ' When two entries share a CurrencyID, only the first rate is kept; skipping
                    ' later ones stops Hashtable.Add from throwing on a duplicate key.
                    If Not currencyRateTable.ContainsKey(OverrideBlank(rate("CurrencyID"), "")) Then
                        ' A fallback rate of 1 is passed for ExchangeRate, so a currency with no
                        ' usable rate leaves its amounts unchanged.
                        currencyRateTable.Add(OverrideBlank(rate("CurrencyID"), ""), OverrideBlank(rate("ExchangeRate"), CType(1, Double), "", 7))
                    End If
                Next

                command.CommandTimeOut = 1200
                Dim nUseMedia As Integer = OverrideBlank(search("UseMedia"), 0L, "")
                Dim nBillMediaSeparately As Integer = OverrideBlank(search("BillMediaSeparately"), 1L, "")
                Dim nExcludeCampaignProjects As Integer = OverrideBlank(search("ExcludeCampaignProjects"), 0L, "")
                ' The same as-of value, with Today as its fallback, is also used for the IO and BC
                ' end dates below, so all three ranges end on one date.
                Dim dThruDate As String = CType(OverrideBlank(search("AsOfDate"), Today, ""), String)
                ' None of these keys or the flags below them are read from search; the procedure
                ' always receives these fixed values, apart from the flags that are reassigned
                ' further down.
                Dim lClientKey As Long = 0
                Dim lParentClientKey As Long = 0
                Dim lCampaignKey As Long = 0
                Dim lAcctMgrKey As Long = 0
                Dim lGLCompanyKey As Long = 0
                Dim lProjMgrKey As Long = 0
                Dim lCampaignSegments As Long = 2
                Dim nExpense As Short = 1
                Dim nExpenseReport As Short = 1
                Dim nPO As Short = 1
                Dim nIO As Short = 1
                Dim nBC As Short = 1
                Dim nOpenOrdersOnly As Short = 1
                Dim nIncludeOHClients As Short = 1
                Dim sIOBeginDate As String = Nothing
                Dim sIOEndDate As String = CType(OverrideBlank(search("AsOfDate"), Today, ""), String)
                Dim sBCBeginDate As String = Nothing
                Dim sBCEndDate As String = CType(OverrideBlank(search("AsOfDate"), Today, ""), String)
                ' IO and BC are 1 only when UseMedia is 1 and BillMediaSeparately is 0. For
                ' example, UseMedia 1 with BillMediaSeparately 1 gives 0 for both, and any
                ' UseMedia other than 1 also gives 0.
                If nUseMedia = 1 Then
                    If nBillMediaSeparately = 0 Then
                        nIO = 1
                        nBC = 1
                    Else
                        nIO = 0
                        nBC = 0
                    End If
                Else
                    nIO = 0
                    nBC = 0
                End If
                ' These replace the initial value of 1 with the caller's choice, and 1 is passed
                ' as the fallback.
                nOpenOrdersOnly = OverrideBlank(search("OpenOrdersOnly"), 1L, "")
                nIncludeOHClients = OverrideBlank(search("IncludeOHClients"), 1L, "")

                ' Clearing first keeps any parameters left on the command from reaching this
                ' procedure.
                Me.command.RemoveParameters(False)
                Me.command.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
                Me.command.AddParameter("@GLCompanyKey", DBValue(lGLCompanyKey, 0), 0, 0)
                Me.command.AddParameter("@ClientKey", DBValue(lClientKey, 0), 0, 0)
                Me.command.AddParameter("@ThruDate", dThruDate, 0, 0)
                Me.command.AddParameter("@AccountManagerKey", DBValue(lAcctMgrKey, 0), 0, 0)
                Me.command.AddParameter("@ProjectManagerKey", DBValue(lProjMgrKey, 0), 0, 0)
                Me.command.AddParameter("@CampaignKey", DBValue(lCampaignKey, 0), 0, 0)
                Me.command.AddParameter("@UserKey", Me.userKey, 0, 0)
                Me.command.AddParameter("@ParentClientKey", DBValue(lParentClientKey, 0), 0, 0)
                Me.command.AddParameter("@CampaignSegments", SqlDbType.Int, 16, lCampaignSegments, 0, 0)
                Me.command.AddParameter("@Expense", SqlDbType.TinyInt, 16, nExpense, 0, 0)
                Me.command.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, nExpenseReport, 0, 0)
                Me.command.AddParameter("@PO", SqlDbType.TinyInt, 16, nPO, 0, 0)
                Me.command.AddParameter("@IO", SqlDbType.TinyInt, 16, nIO, 0, 0)
                Me.command.AddParameter("@IOBeginDate", DBValue(sIOBeginDate), 0, 0)
                Me.command.AddParameter("@IOEndDate", DBValue(sIOEndDate), 0, 0)
                Me.command.AddParameter("@BC", SqlDbType.TinyInt, 16, nBC, 0, 0)
                Me.command.AddParameter("@BCBeginDate", DBValue(sBCBeginDate), 0, 0)
                Me.command.AddParameter("@BCEndDate", DBValue(sBCEndDate), 0, 0)
                Me.command.AddParameter("@OpenOrdersOnly", CLng(nOpenOrdersOnly), 0, 0)
                Me.command.AddParameter("@IncludeOverheadClients", CLng(nIncludeOHClients), 0, 0)
                ' CountOnly is set to 1 here and in loadRetainerUnbilledAmount. What comes back is
                ' handled by the ReturnValue branch below.
                Me.command.AddParameter("@CountOnly", 1L, 0, 0)
                Dim campaignFFUnbilledTable As DataView = Me.command.ExecuteDataView("spMassBillingGetCampaignFF")

                Dim currencyID As String = ""
                Dim unbilledAmount As Double = 0.00

                ' With a ReturnValue of 1, the amount is built from the rows here and written to
                ' the cache. With any other value, a single precomputed amount is read from the
                ' first row instead.
                If Me.command.ReturnValue = 1 Then
                    ' Read the data rows and sums the unbilled amount
                    For Each row As Object In campaignFFUnbilledTable
                        currencyID = OverrideNull(row("CurrencyID"), "")
                        ' A row with no CurrencyID is added as it stands, with no conversion.
                        If currencyID.Length = 0 Then
                            unbilledAmount += OverrideNull(row("BillAmount"), 0.00, 2) + OverrideNull(row("ExtraExpensesAmount"), 0.00, 2)
                        Else
                            If currencyRateTable.ContainsKey(currencyID) Then

                                Dim currencyExchangeRate As Double = CType(currencyRateTable.Item(currencyID), Double)
                                ' The row's bill and extra-expense amounts are added first and
                                ' then multiplied by the rate. For example, 100 plus 20 at a rate
                                ' of 1.5 adds 180.
                                unbilledAmount += (OverrideNull(row("BillAmount"), 0.00, 2) + OverrideNull(row("ExtraExpensesAmount"), 0.00, 2)) * currencyExchangeRate
                            Else
                                ' A currency missing from the caller's rates is added unconverted
                                ' rather than skipped.
                                unbilledAmount += OverrideNull(row("BillAmount"), 0.00, 2) + OverrideNull(row("ExtraExpensesAmount"), 0.00, 2)
                            End If
                        End If
                    Next

                    'Save in cache
                    Me.command.RemoveParameters(False)
                    ' The cache entry is keyed by the tUser entity, the current user's key and
                    ' this ProcessID, so each user has a separate cached total.
                    Me.command.AddParameter("@Entity", "tUser", 0, 0)
                    Me.command.AddParameter("@EntityKey", Me.userKey, 0, 0)
                    Me.command.AddParameter("@ProcessID", "today.billing.campaignFFUnbilled", 0, 0)
                    ' The cached total expires 60 minutes after it is written.
                    Me.command.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
                    Me.command.AddParameter("@ProcessAmount", unbilledAmount, 0, 0)
                    ' The view returned by the cache update is discarded; only the write matters.
                    Me.command.ExecuteDataView("sptCacheUpdate")
                Else
                    ' This branch expects at least one row holding the CampaignFFUnbilledAmount
                    ' column. The cache is not updated on this path.
                    unbilledAmount = CType(campaignFFUnbilledTable.Table.Rows(0)("CampaignFFUnbilledAmount"), Double)
                End If
                ' The same total is returned whichever branch produced it.
                Me.data.Add("UnbilledAmount", unbilledAmount)

                Return Me.setResponse()
            End If
            ' When initRequest returns False, all the work is skipped and the existing response is
            ' returned.
            Return Me.response
        End Function

        ''' <summary>
        ''' Returns the full retainer table under retainers, using filters taken from search. The
        ''' sum of its amounts is also cached under the retainerUnbilled ProcessID.
        ''' </summary>
        Public Function loadRetainer(ByVal request As ASObject) As ASObject
            Const FUNCTION_NAME As String = "loadRetainer"
            If initRequest(request, True, False) Then
                Dim search As ASObject = parms("search")
                Dim lGLCompanyKey As Long = OverrideBlank(search("GLCompanyKey"), 0L, "")
                Dim lOfficeKey As Long = OverrideBlank(search("OfficeKey"), 0L, "")
                Dim nIncludeOHClients As Short = OverrideBlank(search("IncludeOHClients"), 1L, "")
                ' A GL company or office key of 0 is sent as -1, the same value that
                ' loadRetainerUnbilledAmount passes by default.
                If lGLCompanyKey = 0 Then lGLCompanyKey = -1
                If lOfficeKey = 0 Then lOfficeKey = -1

                Try
                    command.CommandTimeOut = 1200
                    Me.command.RemoveParameters(False)
                    Me.command.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
                    ' Client, parent client, end date and invoice date go from search to the
                    ' procedure through DBValue, with no other checks.
                    Me.command.AddParameter("@ClientKey", DBValue(search("ClientKey"), 0), 0, 0)
                    Me.command.AddParameter("@GLCompanyKey", lGLCompanyKey, 0, 0)
                    Me.command.AddParameter("@OfficeKey", lOfficeKey, 0, 0)
                    Me.command.AddParameter("@ThruDate", DBValue(search("EndDate")), 0, 0)
                    Me.command.AddParameter("@InvoiceDate", DBValue(search("InvoiceDate")), 0, 0)
                    Me.command.AddParameter("@UserKey", Me.userKey, 0, 0)
                    Me.command.AddParameter("@ParentClientKey", DBValue(search("ParentClientKey"), 0), 0, 0)
                    Me.command.AddParameter("@IncludeOverheadClients", CLng(nIncludeOHClients), 0, 0)
                    dt = Me.command.ExecuteDataTable("spMassBillingGetRetainer")
                    data.Add("retainers", dt)

                    'Save in cache
                    Dim retainerUnbilled As Double = 0.00
                    ' The retainer, unbilled labor and unbilled expense amounts of each row are
                    ' summed as they stand, with no currency conversion.
                    For Each Row As DataRow In dt.Rows
                        retainerUnbilled += OverrideNull(Row("RetainerAmount"), 0.00, 2) + OverrideNull(Row("UnbilledLaborAmount"), 0.00, 2) + OverrideNull(Row("UnbilledExpenseAmount"), 0.00, 2)
                    Next
                    Me.command.RemoveParameters(False)
                    Me.command.AddParameter("@Entity", "tUser", 0, 0)
                    Me.command.AddParameter("@EntityKey", Me.userKey, 0, 0)
                    Me.command.AddParameter("@ProcessID", "today.billing.retainerUnbilled", 0, 0)
                    Me.command.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
                    Me.command.AddParameter("@ProcessAmount", retainerUnbilled, 0, 0)
                    Me.command.ExecuteDataView("sptCacheUpdate")
                Catch ex As Exception
                    ' Any failure, including one in the cache update, is recorded with
                    ' appendError, and setResponse still runs. Data added before the failure stays
                    ' in the reply.
                    Me.appendError(ex.Message, "row", "", "")
                End Try

                Return Me.setResponse()
            End If
            Return Me.response
        End Function

        ''' <summary>
        ''' Follows the same pattern as loadCampaignFFUnbilledAmount with spMassBillingGetRetainer.
        ''' It sums retainer, unbilled labor and unbilled expense amounts, converted through the
        ''' caller's rates, and wraps the work in a Try block.
        ''' </summary>
        Public Function loadRetainerUnbilledAmount(ByVal request As ASObject) As ASObject
            Const FUNCTION_NAME As String = "loadRetainerUnbilledAmount"
            If Me.initRequest(request, True, False) Then
                Dim lClientKey As Long = 0
                Dim lParentClientKey As Long = 0
                ' These start at -1, the value loadRetainer uses in place of 0, and nothing in
                ' this method changes them.
                Dim lGLCompanyKey As Long = -1
                Dim lOfficeKey As Long = -1
                Dim search As ASObject = CType(Me.parms("search"), ASObject)
                Dim currencyRates As Array = CType(parms("currencyRates"), Array)
                Dim currencyRateTable As Hashtable = New Hashtable()
                Dim nIncludeOHClients As Short = OverrideBlank(search("IncludeOHClients"), 1L, "")
                For Each rate As ASObject In currencyRates
                    If Not currencyRateTable.ContainsKey(OverrideBlank(rate("CurrencyID"), "")) Then
                        currencyRateTable.Add(OverrideBlank(rate("CurrencyID"), ""), OverrideBlank(rate("ExchangeRate"), CType(1, Double), "", 7))
                    End If
                Next

                Try
                    command.CommandTimeOut = 1200
                    Me.command.RemoveParameters(False)
                    Me.command.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
                    Me.command.AddParameter("@ClientKey", DBValue(lClientKey, 0), 0, 0)
                    Me.command.AddParameter("@GLCompanyKey", lGLCompanyKey, 0, 0)
                    Me.command.AddParameter("@OfficeKey", lOfficeKey, 0, 0)
                    ' The as-of date, with Today as its fallback, is used as both the through date
                    ' and the invoice date.
                    Me.command.AddParameter("@ThruDate", OverrideBlank(search("AsOfDate"), Today, ""), 0, 0)
                    Me.command.AddParameter("@InvoiceDate", OverrideBlank(search("AsOfDate"), Today, ""), 0, 0)
                    Me.command.AddParameter("@UserKey", Me.userKey, 0, 0)
                    Me.command.AddParameter("@ParentClientKey", DBValue(lParentClientKey, 0), 0, 0)
                    Me.command.AddParameter("@IncludeOverheadClients", CLng(nIncludeOHClients), 0, 0)
                    Me.command.AddParameter("@CountOnly", 1L, 0, 0)
                    Dim dvRetainer As DataView = Me.command.ExecuteDataView("spMassBillingGetRetainer")

                    Dim currencyID As String = ""
                    Dim amount As Double = 0.00

                    ' The same ReturnValue split applies: compute and cache when it is 1,
                    ' otherwise read one precomputed amount.
                    If Me.command.ReturnValue = 1 Then
                        For Each row As Object In dvRetainer
                            currencyID = OverrideNull(row("CurrencyID"), "")
                            If currencyID.Length = 0 Then
                                amount += OverrideNull(row("RetainerAmount"), 0.00, 2) + OverrideNull(row("UnbilledLaborAmount"), 0.00, 2) + OverrideNull(row("UnbilledExpenseAmount"), 0.00, 2)
                            Else
                                If currencyRateTable.ContainsKey(currencyID) Then

                                    Dim currencyExchangeRate As Double = CType(currencyRateTable.Item(currencyID), Double)
                                    ' The three amounts are added before the rate is applied. For
                                    ' example, 50, 30 and 20 at a rate of 0.8 add 80.
                                    amount += (OverrideNull(row("RetainerAmount"), 0.00, 2) + OverrideNull(row("UnbilledLaborAmount"), 0.00, 2) + OverrideNull(row("UnbilledExpenseAmount"), 0.00, 2)) * currencyExchangeRate
                                Else
                                    amount += OverrideNull(row("RetainerAmount"), 0.00, 2) + OverrideNull(row("UnbilledLaborAmount"), 0.00, 2) + OverrideNull(row("UnbilledExpenseAmount"), 0.00, 2)
                                End If
                            End If
                        Next

                        'Save in cache
                        Me.command.RemoveParameters(False)
                        Me.command.AddParameter("@Entity", "tUser", 0, 0)
                        Me.command.AddParameter("@EntityKey", Me.userKey, 0, 0)
                        ' This ProcessID is the one loadRetainer writes, so whichever method runs
                        ' last sets the cached retainer total.
                        Me.command.AddParameter("@ProcessID", "today.billing.retainerUnbilled", 0, 0)
                        Me.command.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
                        Me.command.AddParameter("@ProcessAmount", amount, 0, 0)
                        Me.command.ExecuteDataView("sptCacheUpdate")
                    Else
                        ' The column read here is RetainerUnbilledAmount, not the one used in the
                        ' campaign method.
                        amount = CType(dvRetainer.Table.Rows(0)("RetainerUnbilledAmount"), Double)
                    End If

                    Me.data.Add("UnbilledAmount", amount)

                Catch ex As Exception
                    Me.appendError(ex.Message, "row", "", "")
                End Try


                Return Me.setResponse()
            End If
            ' An initRequest result of False returns the existing response untouched.
            Return Me.response
        End Function


    End Class
End Namespace
