' Serves the purchasing vendor screens: dashboard searches, the new-vendor form, the vendor edit
' view with its totals and counts, related listings, the activity diary, saving one or many
' vendors, and deleting a vendor. Each public function takes a request, runs initRequest, checks
' rights or record access, queries through DAL stored procedures or inline SQL, fills data, and
' ends with setResponse. Private overloads with the same names hold the queries, so getCompany and
' getCompanyCounts reuse them for sums and counts. DAL parameters and the dt field are shared by
' all members, so every query clears the parameters first, and dt holds only the latest result.
' updateData encrypts the bank numbers before saving, and getCompany decrypts them only for users
' who hold purch_viewbankinfo.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Purchasing
''' <summary>
''' Remote handler for vendor records, which are tCompany rows. It inherits request parsing, rights
''' checks and the data, parms, response, DAL and dt members from RemoteObjectHandler.
''' </summary>
Public Class Vendor
    Inherits RemoteObjectHandler
    ''' <summary>
    ''' Called from Client Dash
    ''' </summary>
    Public Function loadDash(ByVal request As ASObject) As ASObject

        ' When initRequest returns False, response already holds the reply, so it is returned
        ' unchanged. Every public function here starts the same way.
        If initRequest(request) = False Then
            Return response
        End If

        ' packageSetup runs only while loaded() is False, so its init data is added on the first
        ' load of the screen and skipped on later calls.
        If loaded() = False Then
            packageSetup(data, "", "cm_editacctinfo,addCompanies,viewOtherCompanies,purch_editpayment", _
              "UseCompanyFolders,UseGLCompany,RestrictToGLCompany,RequireGLCompany,UseMedia", "voucherEdit")
        End If

        ' Both rights are required. Missing either one denies the whole dashboard, even when only
        ' favorites or recents were asked for.
        If hasRight("cm_viewvendorlist") = False OrElse hasRight("useCompanies") = False Then Return setResponseAccessDenied()

        Dim criteriaOptions As ASObject = parms("criteriaOptions")
        Dim searchText As String = Util.OverrideBlank(criteriaOptions("searchText"))
        ' A blank value becomes -1. Only the value 1 runs the favorites query, and -1 is what
        ' searchVendors receives for a filter that is not in use.
        Dim getFavorites As Integer = Util.OverrideBlank(criteriaOptions("getFavorites"), -1, "")
        Dim getRecents As Integer = Util.OverrideBlank(criteriaOptions("getRecents"), -1, "")

        'order matters here
        If searchText.Length > 0 Then
            ' Each searchVendors call overwrites the shared dt, so each table is added under its
            ' own name before the next query runs. The text search passes -1 for both the favorite
            ' and the recent flags.
            dt = searchVendors(searchText, hasRight("viewOtherContacts"), -1, -1)
            addTable(dt, "searchResults")
        End If
        If getFavorites = 1 Then
            dt = searchVendors("", hasRight("viewOtherContacts"), getFavorites, -1)
            addTable(dt, "favorites")
        End If
        If getRecents = 1 Then
            dt = searchVendors("", hasRight("viewOtherContacts"), -1, getRecents)
            ' DefaultView.Sort orders only the view. ToTable copies the rows in that order, so the
            ' recents table goes out sorted newest-first by RecentSort. Adding dt itself would
            ' send the rows in their original order.
            Dim oView As DataView = dt.DefaultView
            oView.Sort = "RecentSort DESC"
            dt = oView.ToTable()
            addTable(dt, "recents")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the defaults for an empty new-vendor form: the default expense account, the default
    ''' GL company, and optionally every column of an existing company passed in the request. It
    ''' also loads the custom field set, with that company's values when one was copied.
    ''' </summary>
    Public Function loadNewVendor(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        If hasRight("addCompanies") = False Then Return setResponseAccessDenied()

        Dim prefs As ASObject
        If loaded() = False Then
            packageSetup(data, "", "cm_editacctinfo,addCompanies,viewOtherCompanies,purch_editpayment", "UseCompanyFolders,UseGLCompany,RestrictToGLCompany,RequireGLCompany,UseMedia,Customizations,POHeaderStandardTextKey,POFooterStandardTextKey", "voucherEdit")

            ' On the first load, prefs come from the init package that packageSetup just built.
            ' Later calls read the preference row directly, so the preferences are fetched only
            ' once per call.
            prefs = response("data")("init")("prefs")
        Else
            prefs = Util.getASObjectFromDataRow(PM.GetPreferenceRow(companyKey))
        End If

        Dim defaults As New ASObject
        ' defaults was just created and is empty, so this lookup finds nothing and customFieldKey
        ' starts at 0. A copied company can replace it below.
        Dim customFieldKey As Long = Util.OverrideBlank(defaults("CustomFieldKey"), 0, "")
        Dim r As DataRow


        DAL.RemoveParameters()
        ' A blank DefaultExpenseAccountKey preference is sent as 0. When no row comes back, both
        ' keys are set to blank, so the client always receives DefaultExpenseAccountName and
        ' DefaultExpenseAccountNumber.
        DAL.AddParameter("GLAccountKey", Util.OverrideBlank(prefs("DefaultExpenseAccountKey"), 0, ""))
        r = DAL.ExecuteDataRow("sptGLAccountGet")
        If DAL.Populated Then
            defaults("DefaultExpenseAccountName") = Util.OverrideNull(r("AccountName"))
            defaults("DefaultExpenseAccountNumber") = Util.OverrideNull(r("AccountNumber"))
        Else
            defaults("DefaultExpenseAccountName") = ""
            defaults("DefaultExpenseAccountNumber") = ""
        End If

        DAL.RemoveParameters()
        ' Same pattern for the default GL company: a blank preference is sent as 0, and a missing
        ' row leaves GLCompanyName and GLCompanyID blank.
        DAL.AddParameter("GLCompanyKey", Util.OverrideBlank(prefs("DefaultGLCompanyKey"), 0, ""))
        r = DAL.ExecuteDataRow("sptGLCompanyGet")
        If DAL.Populated Then
            defaults("GLCompanyName") = Util.OverrideNull(r("GLCompanyName"))
            defaults("GLCompanyID") = Util.OverrideNull(r("GLCompanyID"))
        Else
            defaults("GLCompanyName") = ""
            defaults("GLCompanyID") = ""
        End If

        'default to the passed-in company for the company info
        'alternatively, you can create another query that gets the defaults for company info independently
        If Util.OverrideBlank(parms("companyKey"), 0, "") > 0 Then
            ' Runs only when a positive companyKey came in. Each column of the returned row
            ' becomes a key in defaults under its column name, so any column named like an earlier
            ' key, such as GLCompanyName, replaces that earlier value.
            DAL.RemoveParameters()
            DAL.AddParameter("CompanyKey", Util.OverrideBlank(parms("companyKey"), 0, ""))
            r = DAL.ExecuteDataRow("sptCompanyGet")
            customFieldKey = Util.OverrideBlank(r("CustomFieldKey"), 0, "")
            If DAL.Populated Then
                Dim c As DataColumn
                For Each c In r.Table.Columns
                    defaults(c.ColumnName) = Util.OverrideNull(r(c.ColumnName))
                Next
            Else
                defaults("CompanyName") = ""
            End If
        End If
        ' Set after the company columns are copied, so the owner of a new vendor is always the
        ' current user, even when the copied company has its own ContactOwnerKey.
        defaults("ContactOwnerKey") = UserKey
        data.Add("defaults", defaults)

        'Add this in to prepare for future implementation of other field sets
        Dim cfm As New CFManager
        ' The field set is looked up for the Company entity of the signed-in owner company.
        ' customFieldKey is 0 unless a company was copied, in which case that company's stored
        ' values fill the fields.
        Dim fieldSetKey As Long = cfm.getFieldSetKey("Company", companyKey)

        'Load the set
        data("CF") = cfm.loadCF(fieldSetKey, customFieldKey, False, UserKey)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Endpoint for the name-matching lookup. checkAccess is made against tCompany with key 0 and
    ''' the rights cm_editacctinfo and addCompanies; the query itself runs in the private overload
    ''' below.
    ''' </summary>
    Public Function getMatchingCompanyNames(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        If checkAccess("tCompany", 0, "cm_editacctinfo,addCompanies") = False Then
            Return setResponseAccessDenied()
        End If

        Dim companyName As String = Util.OverrideBlank(parms("CompanyName"))
        getMatchingCompanyNames(companyName)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Finds companies whose name contains companyName, scoped by the owner company and the current
    ''' user. The result is added as matchingCompanyNames, and the shared dt is overwritten.
    ''' </summary>
    Private Sub getMatchingCompanyNames(ByVal companyName As String)

        DAL.RemoveParameters()
        DAL.AddParameter("@OwnerCompanyKey", companyKey)
        DAL.AddParameter("@UserKey", userKey)
        DAL.AddParameter("@FindCompanyName", companyName)
        dt = DAL.ExecuteDataTable("sptCompanyGetByCompanyNameSubstring")
        addTable(dt, "matchingCompanyNames")

    End Sub

    ''' <summary>
    ''' Reports under "exists" the number PM.ValidVendor returns for this VendorID within the owner
    ''' company. The access check is the same as getMatchingCompanyNames.
    ''' </summary>
    Public Function validVendorID(request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        If checkAccess("tCompany", 0, "cm_editacctinfo,addCompanies") = False Then
            Return setResponseAccessDenied()
        End If

        Dim VendorID As String = Util.OverrideBlank(parms("VendorID"))
        Dim exists As Long = PM.ValidVendor(companyKey, VendorID)

        data.Add("exists", exists)


        Return setResponse()
    End Function

    ''' <summary>
    ''' Single query behind the dashboard. The search text, user key and flags go through
    ''' Util.DBValue, with -1 given as the second argument for both flags. ViewOtherCompanies is
    ''' whatever Boolean the caller supplies. The shared dt is returned.
    ''' </summary>
    Private Function searchVendors(ByVal SearchText As String, ByVal ViewOtherCompanies As Boolean, ByVal IsFavorite As Integer, ByVal IsRecent As Integer) As DataTable

        DAL.RemoveParameters()
        DAL.AddParameter("@OwnerCompanyKey", companyKey)
        DAL.AddParameter("@Search", Util.DBValue(SearchText))
        DAL.AddParameter("@UserKey", Util.DBValue(userKey))
        DAL.AddParameter("@ViewOtherCompanies", ViewOtherCompanies)
        DAL.AddParameter("@IsFavorite", Util.DBValue(IsFavorite, -1))
        DAL.AddParameter("@IsRecent", Util.DBValue(IsRecent, -1))

        dt = DAL.ExecuteDataTable("sptCompanyVendorDash")

        Return dt
    End Function


    ''' <summary>
    ''' Loads one vendor for the edit screen. Besides the company row, it adds the decrypted bank
    ''' numbers, purchase totals, the unpaid balance, payment-format flags, addresses, payment
    ''' metrics, custom fields and attachments, and it records an app-history entry.
    ''' </summary>
    Public Function getCompany(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If
        Dim vendorKey As Long = Util.OverrideBlank(parms("companyKey"), 0, "")
        Dim r As DataRow = PM.GetCompanyRow(vendorKey)

        ' Access is refused only when checkAccess fails and the current user is also not the
        ' vendor's ContactOwnerKey. An owner can therefore open their own vendor without the
        ' viewOtherCompanies right. A null owner reads as 0.
        If checkAccess("tCompany", vendorKey, "viewOtherCompanies", True) = False And Not Util.OverrideNull(r("ContactOwnerKey"), 0) = UserKey Then
            Return setResponseAccessDenied()
        End If

        If loaded() = False Then
            packageSetup(data, "LastNameFirst,CompanyTitleList,w_zipcode", "cm_viewclientlist,cm_editacctinfo,viewOtherCompanies,foldersCompanies,useCompanies,addCompanies,deleteCompanies,editOtherCompanies,adminsetup_glcompanyaccess,adminsetup_media," & _
              "editOtherContacts,addContacts,moveFoldersContacts,useContacts,addOpp,useOpp,viewOtherOpp,formuse,prjeditestimate,purch_viewpo,purch_editvoucher,purch_viewvoucher,purch_editpayment," & _
              "purch_viewbankinfo,purch_editbankinfo,billingcreditcard,editEINNumber,viewEINNumber,billingviewinvoice,billingpayments,adminUserSettings,", "Customizations,UseCompanyFolders,ShowICTSetup,UseClass,RequireClasses,UseOffice,RequireOffice,UseBillingTitles,UseGLCompany,RestrictToGLCompany,RequireGLCompany,MultiCurrency,UseMedia", "clientEdit")
            ' WebDAV setup joins the init data only on the first load, alongside packageSetup.
            WebDAVUtils.initWebdav(companyKey, UserKey, data)
        End If

        Dim company As New ASObject
        Dim counts As New ASObject
        Dim totalPurchases As Double = 0.0
        Dim yearPurchases As Double = 0.0
        Dim unpaidBalance As Double = 0.0
        Dim currentYear As Integer = Date.Now.Year

        company = Util.getASObjectFromDataRow(r)
        ' The favorite flag is keyed by the purchasing.vendors list, the vendor's CompanyKey and
        ' the current user.
        company("IsFavorite") = PM.IsFavorite("purchasing.vendors", company("CompanyKey"), UserKey)

        ' Bank numbers are stored encrypted (updateData encrypts them before saving) and are
        ' decrypted here for the edit screen, for a user with purch_viewbankinfo; others get blanks.
        Dim viewBankInfo As Boolean = hasRight("purch_viewbankinfo")
        company("BankAccountNumber") = If(viewBankInfo, Util.Decrypt(company("BankAccountNumber"), True), "")
        company("BankRoutingNumber") = If(viewBankInfo, Util.Decrypt(company("BankRoutingNumber"), True), "")

        'Get unpaid balance
        dt = getVouchersUnpaid(vendorKey)
        ' Sums AmountDueHC over every row sptVoucherOpen returns for the vendor. For example, open
        ' vouchers with 100.00 and 25.50 due give an UnpaidBalance of 125.50.
        For Each dr In dt.Rows
            unpaidBalance += dr("AmountDueHC")
        Next

        dt = getVouchers(vendorKey)
        For Each dr In dt.Rows
            ' Every voucher adds to TotalPurchases, with a null total counted as 0. Only vouchers
            ' whose InvoiceDate is a valid date in the server's current calendar year also add to
            ' YearPurchases, so a voucher invoiced last year raises TotalPurchases only.
            totalPurchases += Util.OverrideNull(dr.Item("VoucherTotalHC"), 0, 2)
            If IsDate(dr("InvoiceDate")) Then
                If CDate(dr("InvoiceDate")).Year = currentYear Then
                    yearPurchases += Util.OverrideNull(dr.Item("VoucherTotalHC"), 0, 2)
                End If
            End If
        Next

        ' dt still holds the voucher listing from getVouchers, so this count is the number of the
        ' vendor's vouchers.
        counts.Add("Vouchers", dt.Rows.Count)

        DAL.RemoveParameters()
        DAL.AddParameter("@companyKey", companyKey)
        ' The three count queries share the one @companyKey parameter added above, because the
        ' parameters are not cleared between them. Each query counts the owner company's active GL
        ' accounts that have that payment format enabled.
        Dim PAINEnabled As DataRow = DAL.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS PAINEnabled FROM tGLAccount (nolock) WHERE PAINEnabled = 1 AND Active = 1 AND CompanyKey = @companyKey")
        Dim ACHEnabled As DataRow = DAL.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS ACHEnabled FROM tGLAccount (nolock) WHERE ACHEnabled = 1 AND Active = 1 AND CompanyKey = @companyKey")
        Dim ABAEnabled As DataRow = DAL.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS ABAEnabled FROM tGLAccount (nolock) WHERE ABAEnabled = 1 AND Active = 1 AND CompanyKey = @companyKey")

        company("TotalPurchases") = totalPurchases
        company("YearPurchases") = yearPurchases
        company("UnpaidBalance") = unpaidBalance

        ' Any nonzero count becomes 1. For example, two ACH-enabled accounts give UseACH 1, and
        ' none gives 0.
        company("UsePAIN") = IIf(PAINEnabled("PAINEnabled") = 0, 0, 1)
        company("UseACH") = IIf(ACHEnabled("ACHEnabled") = 0, 0, 1)
        company("UseABA") = IIf(ABAEnabled("ABAEnabled") = 0, 0, 1)

        data.Add("counts", counts)
        ' The private getAddressList overload returns the vendor's address rows. The addresses go
        ' into data beside company rather than inside it.
        data.Add("addressList", getAddressList(vendorKey))

        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        ' Payment metrics are requested from the current server time, with GLCompanyKey 0, for
        ' this vendor within the owner company.
        DAL.AddParameter("@FromDate", Date.Now)
        DAL.AddParameter("@GLCompanyKey", 0)
        DAL.AddParameter("@UserKey", userKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        data.Add("paymentMetrics", Util.getASObjectFromDataRow(DAL.ExecuteDataTable("spDBMetricPaymentPeriodDetail")))

        'Get fields set(s)
        'Add this in to prepare for future implementation of other field sets
        Dim cfm As New CFManager
        Dim fieldSetKey As Long = cfm.getFieldSetKey("Company", companyKey)
        ' The vendor's own CustomFieldKey selects the stored custom values, and a blank key is
        ' sent as 0.
        company("CF") = cfm.loadCF(fieldSetKey, Util.OverrideBlank(company("CustomFieldKey"), 0, ""), False, UserKey)

        ' Records in app history that this vendor was opened in the edit screen, under its key and
        ' name.
        PM.logAppHistory(companyKey, userKey, "Vendors", "purchasing.vendors.edit", company("CompanyKey"), company("CompanyName"))

        DAL.RemoveParameters()
        DAL.AddParameter("@AssociatedEntity", "tCompany")
        DAL.AddParameter("@EntityKey", vendorKey)
        ' Lists the attachments stored against the tCompany entity with the vendor's key.
        data.Add("attachments", DAL.ExecuteDataTable("sptAttachmentGetEntityList"))

        data.Add("company", company)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Fills the counts for the vendor's related-record tabs. It uses the same owner-or-access rule
    ''' as getCompany. Most counts come from running the full listing helpers and counting their
    ''' rows.
    ''' </summary>
    Public Function getCompanyCounts(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        Dim vendorKey As Long = Util.OverrideBlank(parms("companyKey"), 0, "")
        Dim r As DataRow = PM.GetCompanyRow(vendorKey)

        If checkAccess("tCompany", vendorKey, "viewOtherCompanies", True) = False And Not Util.OverrideNull(r("ContactOwnerKey"), 0) = UserKey Then
            Return setResponseAccessDenied()
        End If

        Dim counts As New ASObject

        ' getPayments overwrites the shared dt, and only its row count is kept.
        dt = getPayments(vendorKey)
        counts.Add("Payments", dt.Rows.Count)

        DAL.RemoveParameters()
        DAL.AddParameter("@companyKey", companyKey)
        DAL.AddParameter("@vendorKey", vendorKey)
        ' The four scalar counts reuse the @companyKey and @vendorKey parameters added just above.
        ' Media rows with MediaKind 1 are reported as Publications and those with 2 as Stations.
        ' Purchase orders with POKind 1 are reported as InsertionOrders and those with 2 as
        ' BroadcastOrders.
        Dim PublicationCount As Long = DAL.ExecScalar(CommandType.Text, "select count(*) from tCompanyMedia (nolock) where MediaKind = 1 and CompanyKey = @companyKey and VendorKey = @vendorKey")
        Dim StationCount As Long = DAL.ExecScalar(CommandType.Text, "select count(*) from tCompanyMedia (nolock) where MediaKind = 2 and CompanyKey = @companyKey and VendorKey = @vendorKey")
        Dim InsertionOrderCount As Long = DAL.ExecScalar(CommandType.Text, "select count(*) from tPurchaseOrder (nolock) where POKind = 1 and CompanyKey = @companyKey and VendorKey = @vendorKey")
        Dim BroadcastOrderCount As Long = DAL.ExecScalar(CommandType.Text, "select count(*) from tPurchaseOrder (nolock) where POKind = 2 and CompanyKey = @companyKey and VendorKey = @vendorKey")

        ' Counts payments with at least one detail line whose VoucherKey matches a VoucherCCKey of
        ' a credit-card row on this vendor's vouchers. GROUP BY PaymentKey lists each payment
        ' once, so a payment with three matching details still counts as 1. Only @vendorKey is
        ' used in this query.
        Dim CreditCardPaymentCount As Long = DAL.ExecScalar(CommandType.Text, "SELECT count(*)" &
                "FROM tPayment p (nolock) " &
                    "INNER JOIN (SELECT p.PaymentKey FROM tPayment p (nolock) " &
                                    "INNER JOIN tPaymentDetail pd (nolock) ON p.PaymentKey = pd.PaymentKey" & vbCrLf &
                                        "INNER JOIN ( SELECT vcc.VoucherCCKey FROM tVoucher v (nolock) INNER JOIN tVoucherCC vcc (nolock) ON v.VoucherKey = vcc.VoucherKey WHERE v.VendorKey = @vendorKey) v " &
                                        "ON pd.VoucherKey = v.VoucherCCKey " &
                                    " GROUP BY p.PaymentKey ) vp ON p.PaymentKey = vp.PaymentKey")

        ' Each of these three counts runs the full listing query and keeps only Rows.Count.
        counts.Add("Contacts", getContacts(vendorKey).Rows.Count)
        counts.Add("PurchaseOrders", getPurchaseOrders(vendorKey).Rows.Count)
        counts.Add("CreditCardCharges", getCreditCardCharges(vendorKey).Rows.Count)

        counts.Add("Publications", PublicationCount)
        counts.Add("Stations", StationCount)
        counts.Add("InsertionOrders", InsertionOrderCount)
        counts.Add("BroadcastOrders", BroadcastOrderCount)
        counts.Add("CreditCardPayments", CreditCardPaymentCount)


        data.Add("counts", counts)

        Return response
    End Function

    ''' <summary>
    ''' Endpoint for reloading the address list alone. checkAccess is called on the vendor with no
    ''' rights list.
    ''' </summary>
    Public Function getAddressList(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim vendorKey As Long = Util.OverrideBlank(parms("companyKey"), 0, "")

        If checkAccess("tCompany", vendorKey) = False Then
            Return setResponseAccessDenied()
        End If

        data.Add("addressList", getAddressList(vendorKey))
        Return setResponse()
    End Function

    Private Function getAddressList(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", vendorKey)
        DAL.AddParameter("@Entity", DBNull.Value)
        DAL.AddParameter("@EntityKey", DBNull.Value)
        DAL.AddParameter("@Active", DBNull.Value)
        DAL.AddParameter("@AddressKey", DBNull.Value)
        dt = DAL.ExecuteDataTable("sptAddressGetList")
        Return dt
    End Function

    ''' <summary>
    ''' Runs the same PM.ValidVendor lookup as validVendorID, but it is gated only by the
    ''' cm_editacctinfo right rather than checkAccess.
    ''' </summary>
    Public Function validClientID(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If
        If hasRight("cm_editacctinfo") = False Then
            Return setResponseAccessDenied()
        End If

        Dim VendorID As String = Util.OverrideBlank(parms("VendorID"))
        Dim exists As Long = PM.ValidVendor(companyKey, VendorID)

        data.Add("exists", exists)

        Return setResponse()
    End Function

    ''' <summary>
    ''' With countOnly true, only ContactCount is returned; otherwise the rows go out as contacts.
    ''' The listing endpoints below follow the same pattern, each with its own right in checkAccess.
    ''' </summary>
    Public Function getContacts(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim countOnly As Boolean = Util.OverrideBlank(parms("countOnly"), False, "")
        Dim vendorKey As Long = Util.OverrideBlank(parms("VendorKey"), 0, "")

        If checkAccess("tCompany", vendorKey, "useContacts") = False Then
            Return setResponseAccessDenied()
        End If

        dt = getContacts(vendorKey)
        If countOnly = True Then
            data.Add("ContactCount", dt.Rows.Count)
        Else
            addTable(dt, "contacts")
        End If

        Return setResponse()
    End Function

    Private Function getContacts(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@Search", DBNull.Value)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@ViewOtherContacts", hasRight("viewOtherContacts"))
        DAL.AddParameter("@IsFavorite", DBNull.Value)
        DAL.AddParameter("@IsRecent", DBNull.Value)
        DAL.AddParameter("@ClientKey", vendorKey)

        dt = DAL.ExecuteDataTable("sptUserContactListing")

        Return dt
    End Function
    ''' <summary>
    ''' Requires purch_editpo on the vendor. The result is returned as PurchaseOrderCount or as the
    ''' PurchaseOrders table.
    ''' </summary>
    Public Function getPurchaseOrders(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim countOnly As Boolean = Util.OverrideBlank(parms("countOnly"), False, "")
        Dim vendorKey As Long = Util.OverrideBlank(parms("VendorKey"), 0, "")

        If checkAccess("tCompany", vendorKey, "purch_editpo") = False Then
            Return setResponseAccessDenied()
        End If

        dt = getPurchaseOrders(vendorKey)
        If countOnly = True Then
            data.Add("PurchaseOrderCount", dt.Rows.Count)
        Else
            addTable(dt, "PurchaseOrders")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' The rows come from sptPurchaseOrderGetVendorListing for the owner company, user and vendor.
    ''' getCompanyCounts also uses this helper for its PurchaseOrders count.
    ''' </summary>
    Private Function getPurchaseOrders(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        dt = DAL.ExecuteDataTable("sptPurchaseOrderGetVendorListing")

        Return dt
    End Function

    ''' <summary>
    ''' Requires purch_usecreditcard on the vendor. The result is returned as CreditCardChargesCount
    ''' or as the CreditCardCharges table.
    ''' </summary>
    Public Function getCreditCardCharges(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim countOnly As Boolean = Util.OverrideBlank(parms("countOnly"), False, "")
        Dim vendorKey As Long = Util.OverrideBlank(parms("VendorKey"), 0, "")

        If checkAccess("tCompany", vendorKey, "purch_usecreditcard") = False Then
            Return setResponseAccessDenied()
        End If

        dt = getCreditCardCharges(vendorKey)
        If countOnly = True Then
            data.Add("CreditCardChargesCount", dt.Rows.Count)
        Else
            addTable(dt, "CreditCardCharges")
        End If

        Return setResponse()
    End Function

    Private Function getCreditCardCharges(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        dt = DAL.ExecuteDataTable("sptVoucherCCChargeGetVendorListing")

        Return dt
    End Function

    ''' <summary>
    ''' Requires purch_editvoucher on the vendor. The result is returned as VouchersCount or as the
    ''' Vouchers table.
    ''' </summary>
    Public Function getVouchers(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim countOnly As Boolean = Util.OverrideBlank(parms("countOnly"), False, "")
        Dim vendorKey As Long = Util.OverrideBlank(parms("VendorKey"), 0, "")

        If checkAccess("tCompany", vendorKey, "purch_editvoucher") = False Then
            Return setResponseAccessDenied()
        End If

        dt = getVouchers(vendorKey)
        If countOnly = True Then
            data.Add("VouchersCount", dt.Rows.Count)
        Else
            addTable(dt, "Vouchers")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' getCompany also uses this listing to sum TotalPurchases and YearPurchases and to count
    ''' vouchers, reading VoucherTotalHC and InvoiceDate from each row.
    ''' </summary>
    Private Function getVouchers(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        dt = DAL.ExecuteDataTable("sptVoucherGetVendorListing")

        Return dt
    End Function
    ''' <summary>
    ''' Requires purch_editpayment on the vendor. The result is returned as PaymentCount or as the
    ''' Payments table.
    ''' </summary>
    Public Function getPayments(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim countOnly As Boolean = Util.OverrideBlank(parms("countOnly"), False, "")
        Dim vendorKey As Long = Util.OverrideBlank(parms("VendorKey"), 0, "")

        If checkAccess("tCompany", vendorKey, "purch_editpayment") = False Then
            Return setResponseAccessDenied()
        End If

        dt = getPayments(vendorKey)
        If countOnly = True Then
            data.Add("PaymentCount", dt.Rows.Count)
        Else
            addTable(dt, "Payments")
        End If

        Return setResponse()
    End Function

    Private Function getPayments(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        dt = DAL.ExecuteDataTable("sptPaymentGetVendorListing")

        Return dt
    End Function

    ''' <summary>
    ''' Returns the vendor's open vouchers from sptVoucherOpen. getCompany sums their AmountDueHC
    ''' into UnpaidBalance.
    ''' </summary>
    Private Function getVouchersUnpaid(ByVal vendorKey As Long) As DataTable
        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@VendorKey", vendorKey)
        dt = DAL.ExecuteDataTable("sptVoucherOpen")

        Return dt
    End Function

    ''' <summary>
    ''' Builds the activity diary for a vendor. It reads the user's hide flags from the
    ''' companySettings session settings, fetches and filters the diary, and moves the attachments
    ''' out of each activity into one shared table.
    ''' </summary>
    Public Function loadConversations(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim appSession As New AppSession
        Dim settings As ASObject = appSession.getSettings(userKey, "companySettings")

        ' Each hide flag defaults to 0 when it is blank in the saved settings.
        Dim hideActivities As Integer = Util.OverrideBlank(settings("companySettings")("hideActivities"), 0, "")
        Dim hideOpenActivities As Integer = Util.OverrideBlank(settings("companySettings")("hideOpenActivities"), 0, "")
        Dim hideClosedActivities As Integer = Util.OverrideBlank(settings("companySettings")("hideClosedActivities"), 0, "")
        Dim hideMeetings As Integer = Util.OverrideBlank(settings("companySettings")("hideMeetings"), 0, "")
        Dim hideProjectItems As Integer = Util.OverrideBlank(settings("companySettings")("hideProjectItems"), 0, "")
        Dim hideTaskItems As Integer = Util.OverrideBlank(settings("companySettings")("hideTaskItems"), 0, "")

        ' A blank maximum becomes 0, which the hasMore check below treats as ten.
        Dim conversationMax As Byte = Util.OverrideBlank(parms("conversationMax"), 0, "")
        Dim conversationMaxTemp As Integer = 0

        Dim unreadCount As Integer = 0
        Dim vendorKey As Long = Util.OverrideBlank(parms("companyKey"), 0, "")
        Dim firstLoad As Boolean = Util.OverrideBlank(parms("firstLoad"), False, "")
        Dim isSearch As Boolean = False

        If Util.OverrideBlank(parms("searchText")).Length > 0 Then
            isSearch = True
        End If

        Dim assignedUserKey As Integer = Util.OverrideBlank(parms("assignedUserKey"), 0, "")

        ' unreadCount and conversationMaxTemp are reported below as they stand after getDiary
        ' returns. The search text for this call is read from the options object. The diary is
        ' then narrowed by the six hide flags.
        Dim activities As ArrayList = Framework.CommonObjects.ActivityCore.getDiary(companyKey, userKey, "tCompany", vendorKey, unreadCount, conversationMax, conversationMaxTemp, Util.OverrideBlank(parms("options")("searchText")), Util.OverrideBlank(parms("StartDate")), Util.OverrideBlank(parms("EndDate")))
        activities = Framework.CommonObjects.ActivityCore.applyDiaryFilter(activities, userKey, hideActivities, hideOpenActivities, hideClosedActivities, hideMeetings, hideProjectItems, hideTaskItems)

        Dim attachments As DataTable = Nothing
        ' The combined table is cloned from the first attachment table that has any rows, so it
        ' stays Nothing when no activity has attachment rows. Each activity's Attachments entry is
        ' removed after its rows are copied, so the attachments are sent only once, in the
        ' attachments table.
        For Each activity In activities
            If activity("Attachments") IsNot Nothing Then
                Dim dt As DataTable = activity("Attachments")
                For Each row In dt.Rows
                    If attachments Is Nothing Then attachments = dt.Clone
                    attachments.ImportRow(row)
                Next
                activity.Remove("Attachments")
            End If
        Next

        data.Add("conversation", activities.ToArray)

        If conversationMaxTemp > 0 Then
            ' hasMore is true only when more items were reported than the requested maximum (ten
            ' when none is given). Otherwise the list is complete.
            If conversationMaxTemp > If(conversationMax > 0, conversationMax, 10) Then
                ' Example: with no maximum sent and 11 items reported, 11 is greater than 10, so
                ' hasMore is True. With exactly 10 reported, it is False.
                data.Add("conversationHasMore", True)
            Else
                'It ends up ten since they want to see more, but there are actually no more.
                data.Add("conversationHasMore", False)
            End If
        Else
            data.Add("conversationHasMore", False)
        End If

        data.Add("unreadCount", unreadCount)
        data.Add("firstLoad", firstLoad)
        data.Add("isSearch", isSearch)
        addTable(attachments, "attachments")

        Return setResponse()


    End Function

    ''' <summary>
    ''' Inserts a vendor when CompanyKey is 0 or blank and updates it otherwise. The steps run in
    ''' order: access checks, custom-field validation, the save procedure, GL company access
    ''' defaults, custom-field values, a new-vendor notification, and event logging.
    ''' </summary>
    Public Function updateData(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        Dim vendorData As ASObject = parms("companyData")
        Dim vendorKey As Long = Util.OverrideBlank(vendorData("CompanyKey"), 0, "")
        Dim entityName As String = "Client"
        Dim vendorIdInvalid As Boolean = False
        Dim createVendorFromEmployee As Object = parms("createVendorFromEmployee")

        'check access
        Dim isInsert As Boolean
        Dim prevCompanyRow As DataRow = Nothing
        ' An update needs cm_editacctinfo on the vendor, and the stored row is kept for the change
        ' logging below. vendorIdInvalid flags a VendorID that is newly assigned: on an update it
        ' is set only when the row had none before.
        If vendorKey > 0 Then
            If checkAccess("tCompany", vendorKey, "cm_editacctinfo") = False Then Return setResponseAccessDenied()
            isInsert = False
            prevCompanyRow = PM.GetCompanyRow(vendorKey)
            If Util.OverrideBlank(vendorData("VendorID"), "").Length > 0 And Util.OverrideBlank(prevCompanyRow("VendorID"), "").Length = 0 Then vendorIdInvalid = True
            ' getCompany sends the bank numbers blank to a user without purch_viewbankinfo: a blank from such a user keeps the stored ones.
            If Not hasRight("purch_viewbankinfo") AndAlso Util.OverrideBlank(vendorData("BankAccountNumber"), "").Length = 0 Then vendorData("BankAccountNumber") = Util.Decrypt(Util.OverrideBlank(prevCompanyRow("BankAccountNumber")), True)
            If Not hasRight("purch_viewbankinfo") AndAlso Util.OverrideBlank(vendorData("BankRoutingNumber"), "").Length = 0 Then vendorData("BankRoutingNumber") = Util.Decrypt(Util.OverrideBlank(prevCompanyRow("BankRoutingNumber")), True)
        Else
            If checkAccess("tCompany", 0, "addCompanies") = False Then Return setResponseAccessDenied()
            isInsert = True
            ' On an insert, any non-blank VendorID sets the flag. That flag later sends
            ' notifyNewVendor once the save succeeds.
            If Util.OverrideBlank(vendorData("VendorID"), "").Length > 0 Then vendorIdInvalid = True
        End If

        'Role is fixed for vendors.  Set the role right now.
        Dim vendor As Short = Util.OverrideNull(vendorData("Vendor"), IIf(Util.OverrideBlank(vendorData("VendorID"), "").Length = 0, 0, 1))

        'Separate out the custom fields from the other field definitions
        Dim preferences As ASObject = Util.getASObjectFromDataRow(PM.GetPreferenceRow(companyKey))
        Dim customFields As ASObject
        customFields = vendorData("CF")

        Dim cfm As New CFManager
        ' When validation fails during employee-to-vendor creation, only CFErrors is flagged and
        ' the save continues. Otherwise the validator's errors are returned and nothing is
        ' written.
        Dim isValid As Boolean = cfm.validate(customFields)


        If isValid = False Then
            If createVendorFromEmployee Then
                data.Add("CFErrors", True)
            Else
                response("errors") = cfm.errors
                Return setResponse()
            End If
        End If

        DAL.RemoveParameters()
        ' @CompanyKey is 0 on an insert. The procedure's return value supplies the key afterwards.
        DAL.AddParameter("@CompanyKey", vendorKey)
        DAL.AddParameter("@OwnerCompanyKey", companyKey)
        DAL.AddParameter("@CompanyName", Util.DBValue(vendorData("CompanyName")))
        DAL.AddParameter("@VendorID", Util.OverrideBlank(vendorData("VendorID")))
        DAL.AddParameter("@Vendor", vendor)
        DAL.AddParameter("@OverheadVendor", Util.OverrideBlank(vendorData("OverheadVendor"), 0, ""))
        DAL.AddParameter("@OnHold", Util.OverrideBlank(vendorData("OnHold"), 0, ""))
        DAL.AddParameter("@VendorDownloaded", Util.OverrideBlank(vendorData("VendorDownloaded"), 0, ""))
        DAL.AddParameter("@WebSite", Util.OverrideBlank(vendorData("WebSite")))
        DAL.AddParameter("@Phone", Util.OverrideBlank(vendorData("Phone")))
        DAL.AddParameter("@Fax", Util.OverrideBlank(vendorData("Fax")))
        DAL.AddParameter("@Active", Util.OverrideBlank(vendorData("Active"), 1, ""))
        DAL.AddParameter("@DefaultExpenseAccountKey", Util.DBValue(vendorData("DefaultExpenseAccountKey"), 0))
        DAL.AddParameter("@DefaultAPAccountKey", Util.DBValue(vendorData("DefaultAPAccountKey"), 0))
        DAL.AddParameter("@VendorSalesTaxKey", Util.DBValue(vendorData("VendorSalesTaxKey"), 0))
        DAL.AddParameter("@VendorSalesTax2Key", Util.DBValue(vendorData("VendorSalesTax2Key"), 0))
        DAL.AddParameter("@DefaultAPApproverKey", Util.DBValue(vendorData("DefaultAPApproverKey"), 0))
        DAL.AddParameter("@DefaultMemo", Util.DBValue(vendorData("DefaultMemo")))
        ' Blank terms fall back to the owner company's preferences, then to 0. For example, a
        ' blank TermsDays with a preference of 10 saves 10. TermsPercent is handled the same way,
        ' with the 2 passed for that field.
        DAL.AddParameter("@TermsDays", Util.OverrideBlank(vendorData("TermsDays"), Util.OverrideBlank(preferences("TermsDays"), 0, "")))
        DAL.AddParameter("@TermsPercent", Util.OverrideBlank(vendorData("TermsPercent"), Util.OverrideBlank(preferences("TermsPercent"), 0.0, "", 2), "", 2))
        DAL.AddParameter("@TermsNet", Util.OverrideBlank(vendorData("TermsNet"), Util.OverrideBlank(preferences("TermsNet"), 0, "")))
        DAL.AddParameter("@Type1099", Util.DBValue(vendorData("Type1099"), 0))
        DAL.AddParameter("@Box1099", Util.DBValue(vendorData("Box1099")))
        DAL.AddParameter("@FATCAFilingRequirement", Util.OverrideBlank(vendorData("FATCAFilingRequirement"), 0, ""))
        DAL.AddParameter("@DBA", Util.DBValue(vendorData("DBA")))
        DAL.AddParameter("@UseDBAForPayment", Util.OverrideBlank(vendorData("UseDBAForPayment"), 0, ""))
        DAL.AddParameter("@EINNumber", Util.DBValue(vendorData("EINNumber")))
        DAL.AddParameter("@CCAccepted", Util.OverrideBlank(vendorData("CCAccepted"), 0, ""))
        DAL.AddParameter("@CCAccountKey", Util.DBValue(vendorData("CCAccountKey"), 0))
        DAL.AddParameter("@EmailCCToAddress", Util.DBValue(vendorData("EmailCCToAddress")))
        DAL.AddParameter("@EmailACHToAddress", Util.DBValue(vendorData("EmailACHToAddress")))
        DAL.AddParameter("@VCardAccepted", Util.OverrideBlank(vendorData("VCardAccepted"), 0, ""))
        DAL.AddParameter("@OnePaymentPerVoucher", Util.OverrideBlank(vendorData("OnePaymentPerVoucher"), 0, ""))
        DAL.AddParameter("@CCPayeeName", Util.DBValue(vendorData("CCPayeeName")))
        ' Both numbers are encrypted before saving. For a user without purch_viewbankinfo, blanks
        ' were replaced above with the decrypted stored values, so re-encrypting them keeps the
        ' existing numbers.
        DAL.AddParameter("@BankAccountNumber", Util.DBValue(Util.Encrypt(vendorData("BankAccountNumber"), True, False)))
        DAL.AddParameter("@BankRoutingNumber", Util.DBValue(Util.Encrypt(vendorData("BankRoutingNumber"), True, False)))
        DAL.AddParameter("@BankAccountName", Util.DBValue(vendorData("BankAccountName")))
        DAL.AddParameter("@BankAccountTypeKey", Util.DBValue(vendorData("BankAccountTypeKey")))
        DAL.AddParameter("@PaymentAddressKey", Util.DBValue(vendorData("PaymentAddressKey")))
        DAL.AddParameter("@Address1", Util.DBValue(vendorData("Address1")))
        DAL.AddParameter("@Address2", Util.DBValue(vendorData("Address2")))
        DAL.AddParameter("@Address3", Util.DBValue(vendorData("Address3")))
        DAL.AddParameter("@City", Util.DBValue(vendorData("City")))
        DAL.AddParameter("@State", Util.DBValue(vendorData("State")))
        DAL.AddParameter("@PostalCode", Util.DBValue(vendorData("PostalCode")))
        DAL.AddParameter("@Country", Util.DBValue(vendorData("Country")))
        DAL.AddParameter("@AddressName", Util.DBValue(vendorData("AddressName")))
        DAL.AddParameter("@PAINEnabled", Util.OverrideBlank(vendorData("PAINEnabled"), 0, ""))
        DAL.AddParameter("@BIC", Util.DBValue(vendorData("BIC")))
        DAL.AddParameter("@IBAN", Util.DBValue(vendorData("IBAN")))
        ' CountryCode is upper-cased, and a CurrencyID of "0" is turned into an empty string
        ' before Util.DBValue.
        DAL.AddParameter("@CountryCode", Util.DBValue(UCase(vendorData("CountryCode"))))
        DAL.AddParameter("@CurrencyID", Util.DBValue(IIf(vendorData("CurrencyID") = "0", "", vendorData("CurrencyID"))))
        DAL.AddParameter("@ACHEnabled", Util.OverrideBlank(vendorData("ACHEnabled"), 0, ""))
        DAL.AddParameter("@POHeaderStandardTextKey", Util.DBValue(vendorData("POHeaderStandardTextKey"), 0))
        DAL.AddParameter("@POFooterStandardTextKey", Util.DBValue(vendorData("POFooterStandardTextKey"), 0))
        DAL.AddParameter("@ContactOwnerKey", Util.DBValue(vendorData("ContactOwnerKey")))
        DAL.AddParameter("@ABAEnabled", Util.OverrideBlank(vendorData("ABAEnabled"), 0, ""))
        DAL.AddParameter("@UserKey", UserKey)
        DAL.AddParameter("@ActiveVendor", Util.OverrideBlank(vendorData("ActiveVendor"), 1, ""))
        DAL.AddParameter("@UseDBAForPayment1099", Util.OverrideBlank(vendorData("UseDBAForPayment1099"), 0, ""))
        DAL.AddParameter("@UseAltAddress", Util.OverrideBlank(vendorData("UseAltAddress"), 0, ""))
        DAL.AddParameter("@AvalaraTaxCodeKey", Util.DBValue(vendorData("AvalaraTaxCodeKey"), 0))

        DAL.ExecNonQuery("sptCompanyUpdateVendor")
        ' A negative return is reported as a duplicate Vendor ID. Any other return is the saved
        ' company's key (the new key on an insert), which is sent back as CompanyKey and used for
        ' every later step.
        If DAL.ReturnValue < 0 Then
            appendError("A company already exists with this Vendor ID", "row", , "vendors")
        Else
            vendorKey = DAL.ReturnValue
            data("CompanyKey") = vendorKey
            DAL.RemoveParameters()
            DAL.AddParameter("@Entity", "tCompany")
            DAL.AddParameter("@EntityKey", vendorKey)
            DAL.AddParameter("@UserKey", UserKey)
            DAL.AddParameter("@CompanyKey", companyKey)
            DAL.AddParameter("@CheckForExistingRow", 1)
            ' CheckForExistingRow 1 is passed when inserting the default GL company access rows
            ' for the vendor.
            DAL.ExecNonQuery("sptGLCompanyAccessInsertDefaults")
        End If

        ' Custom values are saved only after a successful save. Each field's value is read from
        ' values under "f" plus its FieldDefKey; for example, FieldDefKey 42 reads values("f42").
        If Not errorsExist And vendorData.ContainsKey("CF") Then
            Dim fields As Object = vendorData("CF")("fields")
            Dim values As ASObject = vendorData("CF")("values")
            If fields.Length > 0 Then
                For Each field In fields
                    DAL.RemoveParameters()
                    DAL.AddParameter("@Entity", "tCompany")
                    DAL.AddParameter("@EntityKey", vendorKey)
                    DAL.AddParameter("@FieldSetKey", field("FieldSetKey"))
                    DAL.AddParameter("@FieldDefKey", field("FieldDefKey"))
                    DAL.AddParameter("@FieldValue", Util.DBValue(values("f" & field("FieldDefKey"))))
                    DAL.AddParameter("@UserKey", userKey)
                    DAL.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                Next
            End If
        End If


        If Not errorsExist Then
            If vendorIdInvalid Then
                Framework.CommonObjects.Notifications.notifyNewVendor(companyKey, userKey, userEmail, vendorKey)
            End If
        End If

        ' Change logging applies only to updates. The new bank numbers are encrypted the same way
        ' as for saving and compared with the stored encrypted text, while the EIN is compared as
        ' plain text.
        If Not errorsExist And Not isInsert Then
            If prevCompanyRow IsNot Nothing Then
                If Util.OverrideBlank(prevCompanyRow("EINNumber")) <> Util.OverrideBlank(vendorData("EINNumber")) Then
                    PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "EIN/SSN was updated", Util.DBValue(vendorData("CompanyName")))
                End If
                If Util.OverrideBlank(prevCompanyRow("BankAccountNumber")) <> Util.OverrideBlank(Util.Encrypt(vendorData("BankAccountNumber"), True, False)) Then
                    PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "Bank Account Number was updated", Util.DBValue(vendorData("CompanyName")))
                End If
                If Util.OverrideBlank(prevCompanyRow("BankRoutingNumber")) <> Util.OverrideBlank(Util.Encrypt(vendorData("BankRoutingNumber"), True, False)) Then
                    PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "Bank Routing Number was updated", Util.DBValue(vendorData("CompanyName")))
                End If

                ' A blank stored ActiveVendor counts as 0 and a null new value counts as 1. The
                ' event records whichever direction the vendor moved.
                If Not Util.OverrideBlank(prevCompanyRow("ActiveVendor"), 0, "") = Util.OverrideNull(vendorData("ActiveVendor"), 1) Then
                    If Util.OverrideNull(vendorData("ActiveVendor"), 1) = 1 Then
                        PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "Vendor " & vendorData("CompanyName") & " was made an active vendor", PM.GetUserName(userKey))
                    Else
                        PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "Vendor " & vendorData("CompanyName") & " was made not an active vendor", PM.GetUserName(userKey))
                    End If
                End If
            End If
        End If

        If Not errorsExist Then
            Dim user As New ASObject
            user = Util.getASObjectFromDataRow(PM.GetUserRow(userKey))
            If isInsert Then
                ' Every successful save also logs a general created or updated event, in addition
                ' to any field-change events above.
                PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Inserted", 0, "Vendor " & Util.DBValue(vendorData("CompanyName")) & " was created", Util.DBValue(vendorData("CompanyName")))
            Else
                PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Updated", 0, "Vendor " & Util.DBValue(vendorData("CompanyName")) & " was updated", Util.DBValue(vendorData("CompanyName")))
            End If

        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies the same edits to every company in the comma-separated keys. It loads the keys into
    ''' a session temp table, runs one UPDATE joined to that table, and then writes the chosen
    ''' custom fields for each key.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        ' SQL Server drops a #temp table when its session ends. The connection is therefore kept
        ' open so #tCompanyKeys survives between the statements below; Finally turns auto-close
        ' back on, including on the early returns.
        DAL.AutoCloseConnection = False
        Try
            Dim options As ASObject = DirectCast(parms("options"), ASObject)
            Dim keys As String = parms("keys")
            Dim folderKey As Long = Util.OverrideBlank(options("CMFolderKey"), 0, "")
            Dim a As Array = keys.Split(",")

            ' Every key must pass checkAccess. The first failure denies the whole batch before
            ' anything is written.
            For Each k In a
                If checkAccess("tCompany", k) = False Then Return setResponseAccessDenied()
            Next

            a = keys.Split(",")
            Dim s As String

            'create temp table of company keys
            s = "CREATE TABLE #tCompanyKeys (CompanyKey int NULL)"
            ' Each INSERT adds one key through a parameter. A blank entry is inserted as 0.
            DAL.ExecNonQuery(CommandType.Text, s, True)
            For Each companyKey In a
                DAL.RemoveParameters()
                DAL.AddParameter("@companyKey", Util.OverrideBlank(companyKey, 0, ""))
                s = " INSERT #tCompanyKeys (CompanyKey) VALUES (@companyKey)"
                DAL.ExecNonQuery(CommandType.Text, s, True)
            Next


            s = "SELECT c.CompanyKey, ContactOwnerKey, CMFolderKey, CustomFieldKey"
            s &= " FROM tCompany c (nolock)"
            s &= " INNER JOIN #tCompanyKeys (nolock) ON c.CompanyKey = #tCompanyKeys.CompanyKey"
            Dim dv As DataView = DAL.ExecuteDataView(CommandType.Text, s)
            ' Without editOtherCompanies, the filter keeps only rows owned by someone else. Any
            ' remaining row aborts the batch with error -200 before anything is changed.
            If hasRight("editOtherCompanies") = False Then
                dv.RowFilter = "ContactOwnerKey <> " & UserKey
                If dv.Count > 0 Then
                    appendError("-200", "row")
                    Return response
                End If
            End If

            ' s is reused to build the SET list. Each chosen option adds ", " only when s already
            ' has text; for example, changing the days and net terms gives "TermsDays =
            ' @TermsDays, TermsNet = @TermsNet".
            s = ""
            DAL.RemoveParameters()

            If options("changeCompanyOwner") Then
                If s.Length > 0 Then s += ", "
                s += "ContactOwnerKey = @ContactOwnerKey"
                DAL.AddParameter("@ContactOwnerKey", Util.DBValue(options("ContactOwnerKey")))
            End If
            If options("changeTermsPct") Then
                If s.Length > 0 Then s += ", "
                s += "TermsPercent = @TermsPercent"
                DAL.AddParameter("@TermsPercent", Util.OverrideBlank(options("TermsPercent"), 0, ""))
            End If
            If options("changeTermsDays") Then
                If s.Length > 0 Then s += ", "
                s += "TermsDays = @TermsDays"
                DAL.AddParameter("@TermsDays", Util.OverrideBlank(options("TermsDays"), 0, ""))
            End If
            If options("changeTermsNet") Then
                If s.Length > 0 Then s += ", "
                s += "TermsNet = @TermsNet"
                DAL.AddParameter("@TermsNet", Util.OverrideBlank(options("TermsNet"), 0, ""))
            End If

            If options("changeDefaultExpenseAccountKey") Then
                If s.Length > 0 Then s += ", "
                s += "DefaultExpenseAccountKey = @DefaultExpenseAccountKey"
                DAL.AddParameter("@DefaultExpenseAccountKey", Util.DBValue(options("DefaultExpenseAccountKey")))
            End If

            If options("changeDefaultAPAccountKey") Then
                If s.Length > 0 Then s += ", "
                s += "DefaultAPAccountKey = @DefaultAPAccountKey"
                DAL.AddParameter("@DefaultAPAccountKey", Util.DBValue(options("DefaultAPAccountKey")))
            End If

            If options("changeSalesTax1") Then
                If s.Length > 0 Then s += ", "
                s += "VendorSalesTaxKey = @VendorSalesTaxKey"
                DAL.AddParameter("@VendorSalesTaxKey", Util.DBValue(options("VendorSalesTaxKey")))
            End If

            If options("changeSalesTax2") Then
                If s.Length > 0 Then s += ", "
                s += "VendorSalesTax2Key = @VendorSalesTax2Key"
                DAL.AddParameter("@VendorSalesTax2Key", Util.DBValue(options("VendorSalesTax2Key")))
            End If

            If options("changeDefaultAPApproverKey") Then
                If s.Length > 0 Then s += ", "
                s += "DefaultAPApproverKey = @DefaultAPApproverKey"
                DAL.AddParameter("@DefaultAPApproverKey", Util.DBValue(options("DefaultAPApproverKey")))
            End If
            If options("changeType1099") Then
                If s.Length > 0 Then s += ", "
                s += "Type1099 = @Type1099"
                DAL.AddParameter("@Type1099", Util.DBValue(options("Type1099")))
                ' A positive Type1099 also writes Box1099. Otherwise Box1099 is set to NULL, so
                ' the box never stays set without a type.
                If Util.OverrideBlank(options("Type1099"), 0, "") > 0 Then
                    s += ", Box1099 = @Box1099"
                    DAL.AddParameter("@Box1099", Util.DBValue(options("Box1099")))
                Else
                    s += ", Box1099 = NULL"
                End If
            End If

            If options("changeCCAccepted") Then
                If s.Length > 0 Then s += ", "
                s += "CCAccepted = @CCAccepted"
                DAL.AddParameter("@CCAccepted", Util.DBValue(options("CCAccepted")))
                ' CCAccountKey is written only when a positive key is sent, so changing CCAccepted
                ' alone leaves the stored account in place.
                If Util.OverrideBlank(options("CCAccountKey"), 0, "") > 0 Then
                    s += ", CCAccountKey = @CCAccountKey"
                    DAL.AddParameter("@CCAccountKey", Util.DBValue(options("CCAccountKey")))
                End If
            End If

            If options("changeVCardAccepted") Then
                If s.Length > 0 Then s += ", "
                s += "VCardAccepted = @VCardAccepted"
                DAL.AddParameter("@VCardAccepted", Util.DBValue(options("VCardAccepted")))
            End If

            If options("changeACHEnabled") Then
                If s.Length > 0 Then s += ", "
                s += "ACHEnabled = @ACHEnabled"
                DAL.AddParameter("@ACHEnabled", Util.DBValue(options("ACHEnabled")))
            End If

            If options("changeCompanyActive") Then
                If s.Length > 0 Then s += ", "
                ' ActiveVendor is written as a literal: 0 when CompanyActive is 0, and 1 for any
                ' other value.
                If options("CompanyActive") = 0 Then
                    s += "ActiveVendor = 0"
                Else
                    s += "ActiveVendor = 1"
                End If
            End If

            If options("changeUseAltAddress") Then
                If s.Length > 0 Then s += ", "
                s += "UseAltAddress = " & IIf(Util.OverrideBlank(options("UseAltAddress"), 0, "") = 1, "1", "0")
            End If

            ' The UPDATE runs only when at least one change option added a column. The parameters
            ' added above belong to this statement.
            If s.Length > 0 Then
                DAL.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET " & s & " from tCompany c (nolock) INNER JOIN #tCompanyKeys ON c.CompanyKey = #tCompanyKeys.CompanyKey", True)
            End If

            'Update custom field values
            If options.ContainsKey("CF") Then
                Dim fields As Object = options("CF")("fields")
                Dim values As ASObject = options("CF")("values")
                If fields.Length > 0 Then
                    Dim changeField As String = ""
                    Dim k As Long
                    ' For each key, a field is written only when the option named "change" plus
                    ' its FieldDefKey equals 1. For example, change42 = 1 writes FieldDefKey 42
                    ' for every key.
                    For Each key As String In keys.Split(",")
                        k = CLng(key)
                        For Each field In fields
                            changeField = "change" & field("FieldDefKey").ToString
                            If options(changeField) = 1 Then
                                DAL.RemoveParameters()
                                DAL.AddParameter("@Entity", "tCompany")
                                DAL.AddParameter("@EntityKey", k)
                                DAL.AddParameter("@FieldSetKey", field("FieldSetKey"))
                                DAL.AddParameter("@FieldDefKey", field("FieldDefKey"))
                                DAL.AddParameter("@FieldValue", Util.DBValue(values("f" & field("FieldDefKey"))))
                                DAL.AddParameter("@UserKey", userKey)
                                DAL.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any exception in the Try block, including a key that fails CLng, is reported as a
            ' row error instead of propagating. Changes already written before the exception are
            ' not rolled back here.
            appendError(ex.Message, "row")
        Finally
            DAL.AutoCloseConnection = True
        End Try

        Return setResponse()

    End Function

    Public Function deleteData(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        'security validation
        Dim vendorKey As Long = Util.OverrideBlank(parms("vendorKey"), 0, "")
        ' The name and company row are read before the delete, because the log entry and the
        ' notification email use them after the row is removed.
        Dim vendorName As String = PM.GetCompanyName(vendorKey)
        Dim entityName As String = "Vendor"

        If checkAccess("tCompany", vendorKey, "deleteCompanies") = False Then Return setResponseAccessDenied()

        Dim companyRow As DataRow = PM.GetCompanyRow(vendorKey)
        Dim ASO As New ASObject
        ASO("r") = Util.getASObjectFromDataRow(companyRow)

        DAL.RemoveParameters()
        DAL.AddParameter("@CompanyKey", vendorKey)
        DAL.ExecNonQuery("sptCompanyDelete")
        ' Return codes are handled by range. -13 appends no error but still stops at the next
        ' check. Codes from -1 to -15 are sent as their number, and lower codes get a generic
        ' message; for example, -20 gives "-20: An unexpected error occurred when deleting the
        ' Company".
        If DAL.ErrorCount = 0 Then
            If DAL.ReturnValue < 0 Then
                If Not DAL.ReturnValue = -13 Then
                    If DAL.ReturnValue >= -15 Then
                        appendError(DAL.ReturnValue.ToString, "row")
                    Else
                        appendError(DAL.ReturnValue & ": An unexpected error occurred when deleting the Company", "row", , "")
                    End If
                End If
            End If
        End If
        ' Any DAL error or negative return code ends the call before logging and email, so these
        ' run only after a successful delete.
        If DAL.ErrorCount > 0 OrElse DAL.ReturnValue < 0 Then Return setResponse()

        'log application history for client delete
        'NOTE: voucher, payment, purchase order, contact, address applicationhistory is logged in their delete functions.
        PM.LogEvent(companyKey, userKey, "Vendor", vendorKey, "Deleted", 0, "Vendor " & vendorName & " was deleted", vendorName)

        DAL.RemoveParameters()
        DAL.AddParameter("@NotificationID", "NEWVENDOR")
        DAL.AddParameter("@CompanyKey", companyKey)
        DAL.AddParameter("@EntityKey", vendorKey)
        ' The recipients are the users listed for the NEWVENDOR notification on this vendor.
        Dim dv As DataView = DAL.ExecuteDataView("sptNotificationIDCompanyList")

        Dim request2 As New ASObject
        request2("type") = "DELETEVENDOR"

        Dim email As New EmailV2(companyKey, userKey)
        With email
            .from = userEmail
            .subject = .localizeSubject("|43502|A vendor has been deleted|", EmailV2.EmailType.etNotification)
            ' Each listed email is added as a recipient. The mail goes out only when
            ' processEmailPage returns a positive value; the page is built with the saved company
            ' row in ASO and a DELETEVENDOR request type.
            For Each dr In dv
                .addTo(Util.OverrideBlank(dr("Email")))
            Next
            If .processEmailPage(EmailV2.EmailType.etNotification, vendorKey, request2, False, ASO) > 0 Then
                .sendMail("newItems")
            End If
        End With

        Return setResponse()
    End Function

End Class
End Namespace
