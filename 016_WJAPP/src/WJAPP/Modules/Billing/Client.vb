' Serves the billing module's client screens as remote calls. These calls list and search clients,
' load one client with its related lists and sales totals, and prepare defaults for a new client.
' They also save single and bulk edits, maintain products, divisions, addresses and GL company
' access, recalculate project labor rates, and delete clients. Most public methods follow the same
' order: initRequest first, returning the prepared response when it fails, then an access or
' rights check. After that, db queries run with RemoveParameters before each new parameter set,
' results go into data or addTable, and setResponse builds the reply. Private overloads with the
' same names as public methods run the listing queries and also store their result in the shared
' dt field, so a table must be used before the next helper overwrites dt.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework


Namespace WJAPP.Modules.Billing

    ''' <summary>
    ''' The members parms, data, response, db, dl, dt, companyKey and userKey are shared by every
    ''' method of an instance, so the private query helpers change state that the public methods
    ''' read afterwards.
    ''' </summary>
    Public Class Client : Inherits RemoteObjectHandler

        ''' <summary>
        ''' Returns the client dashboard lists. searchText, getFavorites and getRecents in
        ''' criteriaOptions each add an independent table, so one call can return searchResults,
        ''' favorites and recents together, or none when all three are blank.
        ''' </summary>
        Public Function loadDash(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' Because the two tests are joined with Or, access is refused when either right is
            ' missing; both cm_viewclientlist and useCompanies are needed.
            If Not hasRight("cm_viewclientlist") Or Not hasRight("useCompanies") Then Return setResponseAccessDenied()

            ' The rights, preferences and clientEdit field set are packaged only when
            ' loaded("loaded") is false, so calls from an already initialised screen skip this
            ' setup.
            If Not loaded("loaded") Then
                Dim dParms As String = ""
                Dim secKeys As String = "cm_viewclientlist,cm_editacctinfo,addCompanies,useCompanies"
                Dim prefKeys As String = "UseClass,RequireClasses,UseOffice,RequireOffice,UseBillingTitles,UseGLCompany,RestrictToGLCompany,RequireGLCompany"
                Dim fieldSetList As String = "clientEdit"
                packageSetup(data, dParms, secKeys, prefKeys, fieldSetList)
            End If

            Dim criteriaOptions As ASObject = parms.Item("criteriaOptions")
            Dim searchText As String = Utilities.OverrideBlank(criteriaOptions.Item("searchText"))
            ' A blank flag becomes -1 and only an explicit 1 requests the list, so 0, -1 and blank
            ' all leave the favorites table out; getRecents follows the same rule.
            Dim getFavorites As Integer = Utilities.OverrideBlank(criteriaOptions.Item("getFavorites"), -1, "")
            Dim getRecents As Integer = Utilities.OverrideBlank(criteriaOptions.Item("getRecents"), -1, "")
            If searchText.Length > 0 Then
                ' A text search passes -1 for both the favorite and the recent filter, the value
                ' these calls use for a filter that is not requested, and passes the
                ' viewOtherCompanies right through to the query.
                dt = searchClients(searchText, hasRight("viewOtherCompanies"), -1, -1)
                addTable(dt, "searchResults")
            End If
            If getFavorites = 1 Then
                dt = searchClients("", hasRight("viewOtherCompanies"), getFavorites, -1)
                addTable(dt, "favorites")
            End If
            If getRecents = 1 Then
                dt = searchClients("", hasRight("viewOtherCompanies"), -1, getRecents)
                ' The recent list is re-sorted by RecentSort descending; ToTable copies the rows
                ' in the view's order, so the sorted copy, not the table as queried, is what gets
                ' added.
                Dim dv As DataView = dt.DefaultView
                dv.Sort = "RecentSort DESC"
                dt = dv.ToTable()
                addTable(dt, "recents")
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Builds the default values for the new-client form. When companyKey is positive it starts
        ''' from that company's row. Each rate, markup, commission and terms field keeps the
        ''' company's own non-zero value and otherwise falls back to the firm's preferences, and the
        ''' GL account and GL company names are looked up for display.
        ''' </summary>
        Public Function loadNewBillableClient(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            Dim cKey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")
            If Not checkAccess("tCompany", cKey, "addCompanies") Then Return setResponseAccessDenied()
            Dim prefs As ASObject
            ' On a first load prefs is read from the init data that packageSetup has just placed
            ' in the response; otherwise it comes from the preference row, so the fallbacks below
            ' have a preferences object on either path.
            If Not loaded("loaded") Then
                Dim dParms As String = ""
                Dim secKeys As String = "cm_viewclientlist,cm_editacctinfo,addCompanies,deleteCompanies"
                Dim prefKeys As String = "UseClass,RequireClasses,UseOffice,RequireOffice,UseBillingTitles,UseGLCompany,DefaultSalesAccountKey,DefaultBillingMethod,DefaultFFLineFormat,DefaultRetainerKey,DefaultExpensesNotIncluded,DefaultAddressKey,DefaultProjectsNonBillableRestrictToGLCompany,RequireGLCompany,GetRateFrom,TimeRateSheetKey,HourlyRate,GetMarkupFrom,ItemRateSheetKey,ItemMarkup,IOCommission,BCCommission,PaymentTermsKey,DefaultARLineFormat,DefaultGLCompanyKey,MultiCurrency,ShowProjectManager,EnableInvoiceEstimateLayouts,AvalaraEnabled"
                Dim fieldSetList As String = "clientEdit"
                packageSetup(data, dParms, secKeys, prefKeys, fieldSetList)
                prefs = response.Item("data")("init")("prefs")
            Else
                prefs = Utilities.getASObjectFromDataRow(dl.GetPreferenceRow(companyKey), False)
            End If
            ' With cKey 0 the result stays an empty ASObject, so every lookup below reads blank
            ' and every field takes its preference or hard default.
            Dim result As New ASObject
            If cKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("CompanyKey", cKey)
                result = Utilities.getASObjectFromDataRow(db.ExecuteDataRow("sptCompanyGet"))
            End If
            ' The company's own custom-field key is captured before result is filled with
            ' defaults; it is used at the end to load that company's custom-field values, and a
            ' new client passes 0.
            Dim cfuCustomFieldKey As Long = Utilities.OverrideBlank(result.Item("CustomFieldKey"), 0, "")
            ' Fallback rule used by the following lines: a blank or zero company value counts as
            ' unset and is replaced by the preference. For example, a company GetRateFrom of 0
            ' with no preference gives 1, while a stored 3 stays 3. A company value deliberately
            ' stored as 0 cannot be told apart from an unset one.
            result.Item("GetRateFrom") = IIf(Utilities.OverrideBlank(result.Item("GetRateFrom"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("GetRateFrom"), 1, ""), Utilities.OverrideBlank(result.Item("GetRateFrom"), 0, ""))
            result.Item("TimeRateSheetKey") = IIf(Utilities.OverrideBlank(result.Item("TimeRateSheetKey"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("TimeRateSheetKey"), 0, ""), Utilities.OverrideBlank(result.Item("TimeRateSheetKey"), 0, ""))
            ' HourlyRate has no preference fallback; a blank rate becomes 0.
            result.Item("HourlyRate") = Utilities.OverrideBlank(result.Item("HourlyRate"), 0, "")
            result.Item("GetMarkupFrom") = IIf(Utilities.OverrideBlank(result.Item("GetMarkupFrom"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("GetMarkupFrom"), 0, ""), Utilities.OverrideBlank(result.Item("GetMarkupFrom"), 0, ""))
            result.Item("ItemRateSheetKey") = IIf(Utilities.OverrideBlank(result.Item("ItemRateSheetKey"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("ItemRateSheetKey"), 0, ""), Utilities.OverrideBlank(result.Item("ItemRateSheetKey"), 0, ""))
            ' Markup and commissions are read as doubles under the same zero-means-unset rule. For
            ' example, a blank company ItemMarkup with a preference of 12.5 gives 12.5, and a
            ' company value of 8 keeps 8.
            result.Item("ItemMarkup") = IIf(Utilities.OverrideBlank(result.Item("ItemMarkup"), 0.0#, "", 2) = 0.0#, Utilities.OverrideBlank(prefs.Item("ItemMarkup"), 0.0#, "", 2), Utilities.OverrideBlank(result.Item("ItemMarkup"), 0.0#, "", 2))
            result.Item("IOCommission") = IIf(Utilities.OverrideBlank(result.Item("IOCommission"), 0.0#, "", 2) = 0.0#, Utilities.OverrideBlank(prefs.Item("IOCommission"), 0.0#, "", 2), Utilities.OverrideBlank(result.Item("IOCommission"), 0.0#, "", 2))
            result.Item("BCCommission") = IIf(Utilities.OverrideBlank(result.Item("BCCommission"), 0.0#, "", 2) = 0.0#, Utilities.OverrideBlank(prefs.Item("BCCommission"), 0.0#, "", 2), Utilities.OverrideBlank(result.Item("BCCommission"), 0.0#, "", 2))
            ' AccountManagerKey defaults to the calling user when the company has none.
            ' ContactOwnerKey on the next line is set to the calling user unconditionally,
            ' replacing any stored owner.
            result.Item("AccountManagerKey") = IIf(Utilities.OverrideBlank(result.Item("AccountManagerKey"), 0, "") = 0, userKey, Utilities.OverrideBlank(result.Item("AccountManagerKey"), 0, ""))
            result.Item("PaymentTermsKey") = IIf(Utilities.OverrideBlank(result.Item("PaymentTermsKey"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("PaymentTermsKey"), 0, ""), Utilities.OverrideBlank(result.Item("PaymentTermsKey"), 0, ""))
            result.Item("ContactOwnerKey") = userKey

            ' These three billing defaults come from preferences only, never from the company row;
            ' null preferences become 1, 0 and -1.
            result.Item("DefaultBillingMethod") = Utilities.OverrideNull(prefs.Item("DefaultBillingMethod"), 1)
            result.Item("DefaultExpensesNotIncluded") = Utilities.OverrideNull(prefs.Item("DefaultExpensesNotIncluded"), 0)
            result.Item("DefaultEstLaborTaxable") = Utilities.OverrideNull(prefs.Item("DefaultEstLaborTaxable"), -1)

            result.Item("DefaultSalesAccountKey") = IIf(Utilities.OverrideBlank(result.Item("DefaultSalesAccountKey"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("DefaultSalesAccountKey"), 0, ""), Utilities.OverrideBlank(result.Item("DefaultSalesAccountKey"), 0, ""))
            ' The resolved sales account key is looked up so the form can show its name and
            ' number. When no row comes back (db.Populated False), both are set to empty strings
            ' rather than left missing.
            db.RemoveParameters()
            db.AddParameter("GLAccountKey", result.Item("DefaultSalesAccountKey"))
            Dim dr As DataRow = db.ExecuteDataRow("sptGLAccountGet")
            If db.Populated Then
                result.Item("DefaultSalesAccountName") = Utilities.OverrideNull(dr("AccountName"))
                result.Item("DefaultSalesAccountNumber") = Utilities.OverrideNull(dr("AccountNumber"))
            Else
                result.Item("DefaultSalesAccountName") = ""
                result.Item("DefaultSalesAccountNumber") = ""
            End If

            ' The GL company follows the same pattern, falling back to the DefaultGLCompanyKey
            ' preference, then looking up its name and ID, which become empty strings when no row
            ' is found.
            result.Item("GLCompanyKey") = IIf(Utilities.OverrideBlank(result.Item("GLCompanyKey"), 0, "") = 0, Utilities.OverrideBlank(prefs.Item("DefaultGLCompanyKey"), 0, ""), Utilities.OverrideBlank(result.Item("GLCompanyKey"), 0, ""))
            db.RemoveParameters()
            db.AddParameter("GLCompanyKey", result.Item("GLCompanyKey"))
            dr = db.ExecuteDataRow("sptGLCompanyGet")
            If db.Populated Then
                result.Item("GLCompanyName") = Utilities.OverrideNull(dr("GLCompanyName"))
                result.Item("GLCompanyID") = Utilities.OverrideNull(dr("GLCompanyID"))
            Else
                result.Item("GLCompanyName") = ""
                result.Item("GLCompanyID") = ""
            End If

            data.Add("defaults", result)
            ' The custom-field set is chosen by the owner firm (companyKey), while the values come
            ' from the client's CustomFieldKey captured earlier.
            Dim cm As New CFManager
            Dim clientFieldSet As Long = cm.getFieldSetKey("Company", companyKey)
            result.Item("CF") = cm.loadCF(clientFieldSet, cfuCustomFieldKey, , userKey)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the activity diary for one client, filtered by the user's saved companySettings
        ''' hide flags, plus one combined attachments table gathered from every diary entry.
        ''' </summary>
        Public Function loadConversations(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim session As New GALTEVIO.Framework.AppSession
            Dim settings As ASObject = session.getSettings(userKey, "companySettings")
            ' Each hide flag defaults to 0 when missing from the saved settings; all six flags are
            ' applied together by applyDiaryFilter after the diary has been read.
            Dim hideActivities As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideActivities"), 0, "")
            Dim hideOpenActivities As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideOpenActivities"), 0, "")
            Dim hideClosedActivities As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideClosedActivities"), 0, "")
            Dim hideMeetings As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideMeetings"), 0, "")
            Dim hideProjectItems As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideProjectItems"), 0, "")
            Dim hideTaskItems As Integer = Utilities.OverrideBlank(settings.Item("companySettings").Item("hideTaskItems"), 0, "")
            ' conversationMax is held in a Byte, so it must lie between 0 and 255; 0 means no
            ' explicit maximum, and the has-more check below then compares against 10.
            Dim maxActivity As Byte = Utilities.OverrideBlank(parms.Item("conversationMax"), 0, "")
            Dim moreActivity As Integer = 0
            Dim unReadCount As Integer = 0
            Dim tCompanykey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")
            Dim isSearch As Boolean = False
            ' isSearch reflects the top-level searchText, while the diary query takes its search
            ' text from options.searchText.
            If Utilities.OverrideBlank(parms.Item("searchText")).Length > 0 Then
                isSearch = True
            End If
            Dim assignedUserKey As Integer = Utilities.OverrideBlank(parms.Item("assignedUserKey"), 0, "")
            ' unReadCount and moreActivity are passed in and read after the call, for the unread
            ' count and the has-more decision.
            Dim list As ArrayList = ActivityCore.getDiary(companyKey, userKey, "tCompany", tCompanykey, unReadCount, maxActivity, moreActivity, Utilities.OverrideBlank(parms.Item("options").Item("searchText")), Utilities.OverrideBlank(parms.Item("StartDate")), Utilities.OverrideBlank(parms.Item("EndDate")))
            list = ActivityCore.applyDiaryFilter(list, userKey, hideActivities, hideOpenActivities, hideClosedActivities, hideMeetings, hideProjectItems, hideTaskItems)
            Dim dt As DataTable = Nothing
            ' Attachments are moved out of each entry into one table. The first attachment table
            ' seen supplies the schema through Clone, every row is imported into it, and the key
            ' is removed so entries are sent without nested tables. When no entry has attachments,
            ' dt is still Nothing when it reaches addTable.
            For Each result As Object In list
                If Not result.Item("Attachments") Is Nothing Then
                    Dim dtConversation As DataTable = result.Item("Attachments")
                    For Each dr As DataRow In dtConversation.Rows
                        If dt Is Nothing Then
                            dt = dtConversation.Clone()
                        End If
                        dt.ImportRow(dr)
                    Next
                    result.Remove("Attachments")
                End If
            Next

            data.Add("conversation", list.ToArray())

            ' conversationHasMore is True only when more entries exist than the requested maximum
            ' (10 when none is given).
            If moreActivity > 0 Then
                ' For example, maxActivity 0 and moreActivity 12 compares 12 > 10 and reports
                ' True, while maxActivity 20 with the same 12 reports False.
                If moreActivity > If(maxActivity > 0, maxActivity, 10) Then
                    data.Add("conversationHasMore", True)
                Else
                    data.Add("conversationHasMore", False)
                End If
            Else
                data.Add("conversationHasMore", False)
            End If
            data.Add("unreadCount", unReadCount)
            data.Add("isSearch", isSearch)
            addTable(dt, "attachments")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the owner firm's companies whose names contain the given text. The call needs
        ''' one of the edit or add rights, and the private overload below runs the query.
        ''' </summary>
        Public Function getMatchingCompanyNames(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tCompany", 0, "cm_editacctinfo,addCompanies") Then Return setResponseAccessDenied()
            Dim companyName As String = Utilities.OverrideBlank(parms.Item("CompanyName"))
            getMatchingCompanyNames(companyName)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Private overload, told apart from the public method by its String parameter. It is
        ''' scoped by owner firm and user, and it writes its rows to the matchingCompanyNames table.
        ''' </summary>
        Private Sub getMatchingCompanyNames(ByVal companyName As String)
            db.RemoveParameters()
            db.AddParameter("@OwnerCompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@FindCompanyName", companyName)
            dt = db.ExecuteDataTable("sptCompanyGetByCompanyNameSubstring")
            addTable(dt, "matchingCompanyNames")
        End Sub

        ''' <summary>
        ''' Loads the full client record for the edit screen. It gathers the first-load setup,
        ''' selected GL company access, divisions, products, addresses, contacts, attachments and
        ''' services. It then adds the company row with a masked card and decrypted bank fields, its
        ''' custom fields, and sales totals computed from the client's invoices.
        ''' </summary>
        Public Function getCompany(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim cKey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")

            If Not checkAccess("tCompany", cKey, "cm_viewclientlist") Then Return setResponseAccessDenied()

            If Not loaded("loaded") Then
                Dim dParms As String = "w_zipcode"
                Dim secKeys As String = "cm_viewclientlist,cm_editacctinfo,viewOtherCompanies,foldersCompanies,useCompanies,addCompanies,deleteCompanies,editOtherCompanies,adminsetup_glcompanyaccess,editOtherContacts,addContacts,moveFoldersContacts,useContacts,addOpp,useOpp,viewOtherOpp,formuse,prjeditestimate,purch_editvoucher,purch_editpayment,billingviewinvoice,billingpayments,adminUserSettings,prjViewCampaign,acct_ar_aging,billingeditinvoice,viewCompanyCustomFields,prjeditestimate,prjviewestimate,billingviewretainers,billingretainers"
                Dim prefKeys As String = "UseCompanyFolders,ShowICTSetup,UseClass,RequireClasses,UseOffice,RequireOffice,UseBillingTitles,UseGLCompany,RestrictToGLCompany,RequireGLCompany,MultiCurrency,RequireUniqueIDOnProdDiv,Customizations,ShowProjectManager,EnableInvoiceEstimateLayouts,ProjectNumStyle,ACHLoginID,ShowClientPortalLogo,AvalaraEnabled"
                Dim fieldSetList As String = "clientEdit"
                packageSetup(data, dParms, secKeys, prefKeys, fieldSetList)
                ' WebDAV data is initialised only on a first load, together with the packaged
                ' setup.
                GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Entity", "tCompany")
            db.AddParameter("@EntityKey", cKey)
            ' Only GL companies marked Selected are sent; when the query returns no rows, the
            ' tGLCompanyAccess table is left out of the reply.
            Dim dv As DataView = db.ExecuteDataView("sptGLCompanyAccessGetListForEntity")
            If db.Populated Then
                dv.RowFilter = "Selected = 1"
                addTable(dv.ToTable, "tGLCompanyAccess")
            End If
            ' These helpers return their tables, which are stored under their own keys in data;
            ' each one also overwrites dt along the way.
            data.Add("clientDivisions", getDivisions(cKey))
            data.Add("clientProducts", getProducts(cKey))
            data.Add("addressList", getAddressList(cKey))
            data.Add("clientContacts", getContacts(cKey))

            ' Attachments
            db.RemoveParameters()
            db.AddParameter("@AssociatedEntity", "tCompany")
            db.AddParameter("@EntityKey", cKey)
            data.Add("attachments", db.ExecuteDataTable("sptAttachmentGetEntityList"))

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", cKey)
            data.Add("selectedServices", db.ExecuteDataTable("sptClientServicesGet"))

            Dim cm As New CFManager
            Dim result As New ASObject
            Dim TotalSales As Double = 0.0
            Dim YearSales As Double = 0.0
            Dim UnPaidBalance As Double = 0.0
            Dim YearToLookFor As Integer = DateTime.Now.Year
            Dim clientFieldSet As Long = cm.getFieldSetKey("Company", companyKey)
            ' Builds the company object from the row; IsFavorite is computed for the
            ' billing.clients list and the calling user.
            result = Utilities.getASObjectFromDataRow(dl.GetCompanyRow(cKey))
            result.Item("IsFavorite") = dl.IsFavorite("billing.clients", result.Item("CompanyKey"), userKey)
            ' A stored card number is decrypted and masked to its last four digits, so a 16-digit
            ' number ending 4242 becomes '**** **** **** 4242'. A decrypted value shorter than
            ' four characters is sent unchanged. updateData recognises the asterisks when the form
            ' is saved.
            If Utilities.OverrideBlank(result.Item("CCNumber")).Length > 0 Then
                Dim cardNumber As String = Utilities.Decrypt(result.Item("CCNumber"))
                If Utilities.OverrideBlank(cardNumber).Length >= 4 Then
                    result.Item("CCNumber") = "**** **** **** " & cardNumber.Substring(cardNumber.Length - 4)
                Else
                    result.Item("CCNumber") = cardNumber
                End If
            End If
            ' Bank routing and account numbers are stored encrypted by updateData and are
            ' decrypted here in full for the form.
            If Utilities.OverrideBlank(result.Item("ACHRoutingNumber")).Length > 0 Then
                Dim routingNumber As String = Utilities.Decrypt(result.Item("ACHRoutingNumber"))
                result.Item("ACHRoutingNumber") = routingNumber
            End If
            If Utilities.OverrideBlank(result.Item("ACHAccountNumber")).Length > 0 Then
                Dim accountNumber As String = Utilities.Decrypt(result.Item("ACHAccountNumber"))
                result.Item("ACHAccountNumber") = accountNumber
            End If

            result.Item("CF") = cm.loadCF(clientFieldSet, Utilities.OverrideBlank(result.Item("CustomFieldKey"), 0, ""), , userKey)

            ' Records this open in the user's app history under the client's key and name.
            dl.logAppHistory(companyKey, userKey, "Clients", "billing.clients.edit", result.Item("CompanyKey"), result.Item("CompanyName"), , "i-avatar")

            Dim sndb As New DBSession
            sndb.LoadUser(userKey)
            ' addressValidation is added only when true, that is when the loaded user session has
            ' the azaddressvalidation customization or the AvalaraEnabled preference; otherwise
            ' the key is absent.
            If sndb.HasCustomization("azaddressvalidation") Or Utilities.OverrideNull(sndb.Pref("AvalaraEnabled"), 0) Then
                data.Add("addressValidation", True)
            End If

            ' Sales figures come from the invoice listing. TotalSales sums AmountTotal where
            ' AdvanceBill is 0, UnPaidBalance sums AmountOpen over every row, and YearSales sums
            ' AmountTotal for invoices dated in the current calendar year, advance bills included.
            ' Example: a current-year advance bill of 100 with 40 open and an earlier-year invoice
            ' of 300 with 0 open give TotalSales 300, YearSales 100 and UnPaidBalance 40.
            dt = getInvoices(cKey)
            For Each dr As DataRow In dt.Rows
                If dr("AdvanceBill") = 0 Then
                    TotalSales += Utilities.OverrideNull(dr("AmountTotal"), 0.0#, 2)
                End If
                UnPaidBalance += Utilities.OverrideNull(dr("AmountOpen"), 0.0#, 2)
                ' Rows whose InvoiceDate is not a date are left out of YearSales but still count
                ' toward the other two totals.
                If IsDate(dr("InvoiceDate")) Then

                    If CType(dr("InvoiceDate"), Date).Year = YearToLookFor Then
                        YearSales += Utilities.OverrideNull(dr("AmountTotal"), 0.0#, 2)
                    End If
                End If
            Next
            result.Item("TotalSales") = TotalSales
            result.Item("YearSales") = YearSales
            result.Item("UnPaidBalance") = UnPaidBalance

            data.Add("company", result)


            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns row counts for ten related lists by running each listing query in full and
        ''' counting its rows. Contacts use the caller's viewOtherContacts right, and projects and
        ''' campaigns use their default active filters.
        ''' </summary>
        Public Function getAllCompanyCounts(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim cKey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")
            If Not checkAccess("tCompany", cKey, "cm_viewclientlist") Then Return setResponseAccessDenied()

            Dim result As New ASObject
            result.Add("Contacts", getContacts(cKey).Rows.Count)
            result.Add("Invoices", getInvoices(cKey).Rows.Count)
            result.Add("Estimates", getEstimates(cKey).Rows.Count)
            result.Add("Projects", getProjects(cKey).Rows.Count)
            result.Add("Opportunities", getOpportunities(cKey).Rows.Count)
            result.Add("Checks", getReceipts(cKey).Rows.Count)
            result.Add("Campaigns", getCampaigns(cKey).Rows.Count)
            result.Add("Products", getProducts(cKey).Rows.Count)
            result.Add("Divisions", getDivisions(cKey).Rows.Count)
            result.Add("Retainers", getRetainers(cKey).Rows.Count)

            data.Add("counts", result)

            Return response

        End Function
        ''' <summary>
        ''' Returns collection metrics for one client as of today, passing GL company 0 and the
        ''' calling user.
        ''' </summary>
        Public Function getMetricCollectionPeriodDetail(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim cKey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")
            If Not checkAccess("tCompany", cKey, "cm_viewclientlist") Then Return setResponseAccessDenied()

            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@FromDate", Today)
                .AddParameter("@GLCompanyKey", 0)
                .AddParameter("@UserKey", userKey)
                .AddParameter("@ClientKey", cKey)
            End With

            data.Add("collectionMetrics", Utilities.getASObjectFromDataRow(db.ExecuteDataTable("spDBMetricCollectionPeriodDetail")))

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the client's addresses and can also make one of them the default. The list is
        ''' read before updateDefaultAddress runs, so it shows the default as it was when the call
        ''' started.
        ''' </summary>
        Public Function getAddressList(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim cKey As Long = Utilities.OverrideBlank(parms.Item("companyKey"), 0, "")
            Dim addresskey As Long = Utilities.OverrideBlank(parms.Item("addressKey"), 0, "")
            ' The default is changed only when setDefaultAddress is true and addressKey is
            ' positive.
            Dim setDefaultAddress As Boolean = Utilities.OverrideBlank(parms.Item("setDefaultAddress"), False, "")
            If Not checkAccess("tCompany", cKey) Then Return setResponseAccessDenied()

            data.Add("addressList", getAddressList(cKey))

            If setDefaultAddress And addresskey > 0 Then
                updateDefaultAddress(addresskey, cKey)
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets tCompany.DefaultAddressKey with a parameterized text command; getAddressList checks
        ''' access to the client before calling it.
        ''' </summary>
        Public Sub updateDefaultAddress(ByVal defaultAddressKey As String, ByVal salesCompanyKey As String)
            Dim sql As String

            sql = "UPDATE tCompany set DefaultAddressKey = @DefaultAddressKey"
            sql = sql & " WHERE  CompanyKey = @SalesCompanyKey"
            db.RemoveParameters()
            db.AddParameter("@DefaultAddressKey", defaultAddressKey)
            db.AddParameter("@SalesCompanyKey", salesCompanyKey)
            db.ExecNonQuery(CommandType.Text, sql, True)
        End Sub

        ''' <summary>
        ''' Lists one client's addresses, passing DBNull for the entity, entity key, active and
        ''' address filters.
        ''' </summary>
        Private Function getAddressList(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", clientKey)
            db.AddParameter("@Entity", DBNull.Value)
            db.AddParameter("@EntityKey", DBNull.Value)
            db.AddParameter("@Active", DBNull.Value)
            db.AddParameter("@AddressKey", DBNull.Value)
            dt = db.ExecuteDataTable("sptAddressGetList")
            Return dt
        End Function

        ''' <summary>
        ''' Checks a proposed client ID within the owner firm. The value stored under exists is the
        ''' key returned by ValidClient, not a Boolean.
        ''' </summary>
        Public Function validClientID(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tCompany", 0, "cm_editacctinfo,addCompanies") Then Return setResponseAccessDenied()
            Dim clientID As String = Utilities.OverrideBlank(parms.Item("CustomerID"))
            Dim clientKey As Long
            clientKey = dl.ValidClient(companyKey, clientID, 0, 0)
            data.Add("exists", clientKey)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Shared by the three dashboard lists. Blank search text, a favorite flag of -1 and a
        ''' recent flag of -1 are how loadDash marks a filter as not requested, and the result is
        ''' both stored in dt and returned.
        ''' </summary>
        Private Function searchClients(ByVal SearchText As String, ByVal ViewOtherCompanies As Boolean, ByVal IsFavorite As Integer, ByVal IsRecent As Integer) As DataTable

            db.RemoveParameters()
            db.AddParameter("@OwnerCompanyKey", companyKey)
            db.AddParameter("@Search", Utilities.DBValue(SearchText))
            db.AddParameter("@UserKey", Utilities.DBValue(userKey, 0))
            db.AddParameter("@ViewOtherCompanies", ViewOtherCompanies)
            db.AddParameter("@IsFavorite", Utilities.DBValue(IsFavorite, -1))
            db.AddParameter("@IsRecent", Utilities.DBValue(IsRecent, -1))

            dt = db.ExecuteDataTable("sptCompanyClientDash")
            Return dt
        End Function

        ''' <summary>
        ''' Wrapper pattern repeated by the listing methods below. It reads countOnly and ClientKey,
        ''' checks access to that client, runs the private overload, and sends either only the row
        ''' count or the full table; a blank countOnly counts as False. Unlike the other listings,
        ''' this one also needs the useContacts right.
        ''' </summary>
        Public Function getContacts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey, "useContacts") Then Return setResponseAccessDenied()
            dt = getContacts(clientKey)
            If countOnly Then
                data.Add("ContactCount", dt.Rows.Count)
            Else
                addTable(dt, "contacts")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Scoped by owner firm and user. The viewOtherContacts right is evaluated on each call,
        ''' and the search, favorite and recent filters are passed as DBNull.
        ''' </summary>
        Private Function getContacts(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Search", DBNull.Value)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ViewOtherContacts", hasRight("viewOtherContacts"))
            db.AddParameter("@IsFavorite", DBNull.Value)
            db.AddParameter("@IsRecent", DBNull.Value)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptUserContactListing")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern as getContacts, with only the client access check, returning
        ''' EstimateCount or the estimates table.
        ''' </summary>
        Public Function getEstimates(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getEstimates(clientKey)
            If countOnly Then
                data.Add("EstimateCount", dt.Rows.Count)
            Else
                addTable(dt, "estimates")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Estimate listing scoped by owner firm, user and client; getAllCompanyCounts also uses it
        ''' for the Estimates count.
        ''' </summary>
        Private Function getEstimates(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptEstimateGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern, returning InvoiceCount or the invoices table.
        ''' </summary>
        Public Function getInvoices(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getInvoices(clientKey)
            If countOnly Then
                data.Add("InvoiceCount", dt.Rows.Count)
            Else
                addTable(dt, "invoices")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Invoice listing scoped by owner firm, user and client; getCompany also reads it to
        ''' compute the sales totals.
        ''' </summary>
        Private Function getInvoices(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptInvoiceGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Active defaults to True when blank, so a caller must send False explicitly to list with
        ''' Active False.
        ''' </summary>
        Public Function getProjects(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getProjects(clientKey, Utilities.OverrideBlank(parms.Item("Active"), True, ""))
            If countOnly Then
                data.Add("ProjectCount", dt.Rows.Count)
            Else
                addTable(dt, "projects")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Project listing with an Active filter that defaults to True; getAllCompanyCounts and
        ''' getCompany rely on that default.
        ''' </summary>
        Private Function getProjects(ByVal clientKey As Long, Optional ByVal active As Boolean = True) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            db.AddParameter("@Active", active)
            dt = db.ExecuteDataTable("sptProjectGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern, returning OpportunityCount or the opportunities table.
        ''' </summary>
        Public Function getOpportunities(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getOpportunities(clientKey)
            If countOnly Then
                data.Add("OpportunityCount", dt.Rows.Count)
            Else
                addTable(dt, "opportunities")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Opportunities are read through the lead listing procedure, scoped by owner firm, user
        ''' and client.
        ''' </summary>
        Private Function getOpportunities(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptLeadGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Receipts are reported under Check names, CheckCount or the checks table.
        ''' </summary>
        Public Function getReceipts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getReceipts(clientKey)
            If countOnly Then
                data.Add("CheckCount", dt.Rows.Count)
            Else
                addTable(dt, "checks")
            End If

            Return setResponse()
        End Function
        Private Function getReceipts(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptCheckGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern, returning CampaignCount or the campaigns table.
        ''' </summary>
        Public Function getCampaigns(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getCampaigns(clientKey)
            If countOnly Then
                data.Add("CampaignCount", dt.Rows.Count)
            Else
                addTable(dt, "campaigns")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' active defaults to 1, and every call in this file uses that default.
        ''' </summary>
        Private Function getCampaigns(ByVal clientKey As Long, Optional ByVal active As Integer = 1) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            db.AddParameter("@Active", active)
            dt = db.ExecuteDataTable("sptCampaignGetClientListing")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern, returning ProductCount or the products table.
        ''' </summary>
        Public Function getProducts(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getProducts(clientKey)
            If countOnly Then
                data.Add("ProductCount", dt.Rows.Count)
            Else
                addTable(dt, "products")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Unlike most listings, the product query takes only the client key; scoping to the owner
        ''' rests on the checkAccess done before it is called.
        ''' </summary>
        Private Function getProducts(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptClientProductGetList")
            Return dt
        End Function
        ''' <summary>
        ''' Same wrapper pattern, returning DivisionCount or the divisions table.
        ''' </summary>
        Public Function getDivisions(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim countOnly As Boolean = Utilities.OverrideBlank(parms.Item("countOnly"), False, "")
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("ClientKey"), 0, "")
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            dt = getDivisions(clientKey)
            If countOnly Then
                data.Add("DivisionCount", dt.Rows.Count)
            Else
                addTable(dt, "divisions")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Division query keyed only by the client, like getProducts, so callers check access to
        ''' the client first.
        ''' </summary>
        Private Function getDivisions(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptClientDivisionGetList")
            Return dt
        End Function

        ''' <summary>
        ''' Has no public wrapper here; getAllCompanyCounts uses it for the Retainers count.
        ''' </summary>
        Private Function getRetainers(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptRetainerGetList")
            Return dt
        End Function


        ''' <summary>
        ''' Returns the GL company lookup list for the user, loaded through LookupUtils with Nothing
        ''' as the extra argument.
        ''' </summary>
        Public Function getGLCompanyListing(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            addTable(WJAPP.Framework.LookupUtils.initLoadTable("tGLCompany", userKey, companyKey, Nothing), "glcompanyList")

            Return setResponse()

        End Function

        'Name:          updateData
        'Parameters:    request - contains the data to be saved
        'Returns:       On success - the key of the updated company row
        '               On failure - returns errors
        'Function:      Inserts or updates a row in the tCompany table
        Public Function updateData(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim CompanyData As ASObject = CType(parms.Item("companyData"), ASObject)

            ' A blank or zero CompanyKey means insert and a positive key means update, and the
            ' right required follows from that: cm_editacctinfo to edit, addCompanies to add.
            Dim cKey As Long = Utilities.OverrideBlank(CompanyData.Item("CompanyKey"), 0, "")
            Dim updateGLAccess As Boolean = Utilities.OverrideBlank(parms.Item("updateGLAccess"), False, "")
            Dim originUniqueIDToAddress As String = "Client"
            Dim wasLead As Boolean = False
            If cKey > 0 Then
                If Not checkAccess("tCompany", cKey, "cm_editacctinfo") Then Return setResponseAccessDenied()
                Dim cFetch As DataRow = dl.GetCompanyRow(cKey)

                ' wasLead marks a company becoming a client in this save: an existing row without
                ' a CustomerID that now receives one, or a new row created with a CustomerID. It
                ' later drives the new-client notification and the Inserted log entry.
                If Utilities.OverrideBlank(CompanyData.Item("CustomerID"), "").Length > 0 And Utilities.OverrideBlank(cFetch.Item("CustomerID"), "").Length = 0 Then
                    wasLead = True
                End If
            Else
                If Not checkAccess("tCompany", 0, "addCompanies") Then Return setResponseAccessDenied()
                If (Utilities.OverrideBlank(CompanyData.Item("CustomerID"), "").Length > 0) Then
                    wasLead = True
                End If
            End If

            ' A BillableClient value in the request wins when it is not null; otherwise the client
            ' is 1 when a CustomerID is supplied and 0 when not. For example, a new row with
            ' CustomerID C100 and no BillableClient is saved as billable.
            Dim billableClient As Short = Utilities.OverrideNull(CompanyData.Item("BillableClient"),
                                                                 IIf((Utilities.OverrideBlank(CompanyData.Item("CustomerID"), "").Length = 0), 0, 1))
            Dim newCustomerID As String = Utilities.OverrideBlank(CompanyData.Item("CustomerID"))
            Dim newCompanyName As String = Utilities.OverrideBlank(CompanyData.Item("CompanyName"))

            ' checkRename starts True for new rows, so the WebDAV step after the save runs for
            ' them. For existing rows it turns True only inside the WebDAV block below, when the
            ' ID or the name changes.
            Dim checkRename As Boolean = (cKey <= 0)
            Dim priorCustomerID As String = ""
            Dim priorCompanyName As String = ""
            Dim oldWebDavClientID As String = ""
            Dim oldWebDavCompanyName As String = ""
            ' The row as it was before the save is read once here and reused for rename detection
            ' and the change log entries; with no key it is looked up with 0.
            Dim priorRow As DataRow = dl.GetCompanyRow(Utilities.OverrideNull(CompanyData.Item("CompanyKey"), 0))
            Dim adjustedAvalaraTaxCodeLogEntry = String.Empty

            ' Rename bookkeeping runs only when noWebDAV is not set, the client is billable and
            ' the firm uses WebDAV. Old folder names prefer the stored WebDAV values and fall back
            ' to the prior ID and name.
            If Not Utilities.OverrideBlank(CompanyData.Item("noWebDAV"), False, "") Then
                If billableClient = 1 And dl.usingWebDAV(companyKey) Then
                    If Not priorRow Is Nothing Then
                        priorCustomerID = Utilities.OverrideNull(priorRow("CustomerID"))
                        priorCompanyName = Utilities.OverrideNull(priorRow("CompanyName"))

                        oldWebDavClientID = Utilities.OverrideNull(priorRow("WebDavClientID"), priorCustomerID)
                        oldWebDavCompanyName = Utilities.OverrideNull(priorRow("WebDavCompanyName"), priorCompanyName)
                        If (priorCustomerID <> newCustomerID) Or (priorCompanyName <> newCompanyName) Then
                            checkRename = True
                        End If
                    End If
                    Dim options As GALTEVIO.Framework.WebDAVServerOptions = dl.GetWebDAVServerOptions(companyKey)
                    ' If errors exist at this point, a -1 row error is appended.
                    If errorsExist Then
                        appendError(-1, "row")
                    End If
                End If
            End If

            ' Firm preferences supply the estimate-labor-taxable default: a null request value
            ' takes DefaultEstLaborTaxable, or -1 when that is null as well.
            Dim preferences As ASObject = Utilities.getASObjectFromDataRow(dl.GetPreferenceRow(companyKey), False)

            Dim estimateLaborTaxable As Long
            If IsDBNull(Utilities.DBValue(CompanyData.Item("EstimateLaborTaxable"))) Then
                estimateLaborTaxable = Utilities.OverrideNull(preferences.Item("DefaultEstLaborTaxable"), -1)
            Else
                estimateLaborTaxable = CompanyData.Item("EstimateLaborTaxable")
            End If

            ' Bank numbers are encrypted before saving; a blank value is sent as an empty string.
            Dim ACHRoutingNumber As String = String.Empty
            If Utilities.OverrideBlank(CompanyData.Item("ACHRoutingNumber"), String.Empty) <> String.Empty Then
                ACHRoutingNumber = Utilities.Encrypt(CompanyData.Item("ACHRoutingNumber"))
            End If

            Dim ACHAccountNumber As String = String.Empty
            If Utilities.OverrideBlank(CompanyData.Item("ACHAccountNumber"), String.Empty) <> String.Empty Then
                ACHAccountNumber = Utilities.Encrypt(CompanyData.Item("ACHAccountNumber"))
            End If

            ' The update procedure receives the whole client record. OverrideBlank(x, d, "")
            ' replaces a blank with d, so GetRateFrom, GetMarkupFrom, NextProjectNum and
            ' ActiveClient default to 1 and most flags to 0, while the billing address B* fields
            ' are always sent as DBNull.
            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", cKey)
                .AddParameter("@OwnerCompanyKey", companyKey)
                .AddParameter("@CompanyName", Utilities.DBValue(CompanyData.Item("CompanyName")))
                .AddParameter("@CustomerID", Utilities.OverrideBlank(CompanyData.Item("CustomerID")))
                .AddParameter("@Address1", Utilities.DBValue(CompanyData.Item("Address1")))
                .AddParameter("@Address2", Utilities.DBValue(CompanyData.Item("Address2")))
                .AddParameter("@Address3", Utilities.DBValue(CompanyData.Item("Address3")))
                .AddParameter("@City", Utilities.DBValue(CompanyData.Item("City")))
                .AddParameter("@State", Utilities.DBValue(CompanyData.Item("State")))
                .AddParameter("@PostalCode", Utilities.DBValue(CompanyData.Item("PostalCode")))
                .AddParameter("@Country", Utilities.DBValue(CompanyData.Item("Country")))
                .AddParameter("@PrimaryContact", Utilities.DBValue(CompanyData.Item("PrimaryContact"), 0))
                .AddParameter("@BillableClient", billableClient)
                .AddParameter("@DefaultSalesAccountKey", Utilities.DBValue(CompanyData.Item("DefaultSalesAccountKey"), 0))
                .AddParameter("@GetRateFrom", Utilities.OverrideBlank(CompanyData.Item("GetRateFrom"), 1, ""))
                .AddParameter("@TimeRateSheetKey", Utilities.DBValue(CompanyData.Item("TimeRateSheetKey"), 0))
                .AddParameter("@HourlyRate", Utilities.DBValue(CompanyData.Item("HourlyRate"), 0))
                .AddParameter("@GetMarkupFrom", Utilities.OverrideBlank(CompanyData.Item("GetMarkupFrom"), 1, ""))
                .AddParameter("@ItemRateSheetKey", Utilities.DBValue(CompanyData.Item("ItemRateSheetKey"), 0))
                .AddParameter("@ItemMarkup", Utilities.OverrideBlank(CompanyData.Item("ItemMarkup"), 0.0#, "", 2))
                .AddParameter("@IOCommission", Utilities.OverrideBlank(CompanyData.Item("IOCommission"), 0.0#, "", 2))
                .AddParameter("@BCCommission", Utilities.OverrideBlank(CompanyData.Item("BCCommission"), 0.0#, "", 2))
                .AddParameter("@BAddress1", DBNull.Value)
                .AddParameter("@BAddress2", DBNull.Value)
                .AddParameter("@BAddress3", DBNull.Value)
                .AddParameter("@BCity", DBNull.Value)
                .AddParameter("@BState", DBNull.Value)
                .AddParameter("@BPostalCode", DBNull.Value)
                .AddParameter("@BCountry", DBNull.Value)
                .AddParameter("@WebSite", Utilities.OverrideBlank(CompanyData.Item("WebSite")))
                .AddParameter("@Phone", Utilities.OverrideBlank(CompanyData.Item("Phone")))
                .AddParameter("@Fax", Utilities.OverrideBlank(CompanyData.Item("Fax")))
                .AddParameter("@AccountManagerKey", Utilities.OverrideBlank(CompanyData.Item("AccountManagerKey")))
                .AddParameter("@DefaultTeamKey", Utilities.DBValue(CompanyData.Item("DefaultTeamKey"), 0))
                .AddParameter("@Comments", Utilities.OverrideBlank(CompanyData.Item("Comments")))
                .AddParameter("@NextProjectNum", Utilities.OverrideBlank(CompanyData.Item("NextProjectNum"), 1, ""))
                .AddParameter("@SalesTaxKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("SalesTaxKey"), 0, ""), 0))
                .AddParameter("@SalesTax2Key", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("SalesTax2Key"), 0, ""), 0))
                .AddParameter("@InvoiceTemplateKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("InvoiceTemplateKey"), 0, ""), 0))
                .AddParameter("@EstimateTemplateKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("EstimateTemplateKey"), 0, ""), 0))
                .AddParameter("@IOBillAt", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("IOBillAt"), -1, ""), -1))
                .AddParameter("@BCBillAt", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("BCBillAt"), -1, ""), -1))
                .AddParameter("@PaymentTermsKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("PaymentTermsKey"), 0, ""), 0))
                .AddParameter("@DefaultARLineFormat", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("DefaultARLineFormat"), -1, ""), -1))
                .AddParameter("@DefaultFFLineFormat", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("DefaultFFLineFormat"), -1, ""), -1))
                .AddParameter("@DefaultRetainerKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("DefaultRetainerKey"), 0, ""), 0))
                .AddParameter("@DefaultBillingMethod", Utilities.OverrideNull(CompanyData.Item("DefaultBillingMethod"), 1))
                .AddParameter("@OneInvoicePer", Utilities.OverrideBlank(CompanyData.Item("OneInvoicePer"), 0, ""))
                .AddParameter("@DefaultExpensesNotIncluded", Utilities.DBValue(CompanyData.Item("DefaultExpensesNotIncluded")))
                .AddParameter("@AddressName", Utilities.DBValue(CompanyData.Item("AddressName")))
                ' DefaultAddressKey defaults to -1 when blank, unlike the other keys here, which
                ' default to 0.
                .AddParameter("@DefaultAddressKey", Utilities.OverrideBlank(CompanyData.Item("DefaultAddressKey"), -1, ""))
                .AddParameter("@BillingAddressKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("BillingAddressKey"), 0, ""), 0))
                .AddParameter("@Overhead", Utilities.OverrideBlank(CompanyData.Item("Overhead"), 0, ""))
                .AddParameter("@GLCompanyKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("GLCompanyKey"), 0, ""), 0))
                .AddParameter("@OfficeKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("OfficeKey"), 0, ""), 0))
                .AddParameter("@BillingManagerKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("BillingManagerKey"), 0, ""), 0))
                .AddParameter("@ProjectColor", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ProjectColor"))))
                .AddParameter("@LockLaborRate", Utilities.OverrideBlank(CompanyData.Item("LockLaborRate"), 0, ""))
                .AddParameter("@LockMarkupFrom", Utilities.OverrideBlank(CompanyData.Item("LockMarkupFrom"), 0, ""))
                .AddParameter("@DateConverted", Utilities.DBValue(CompanyData.Item("DateConverted")))
                .AddParameter("@BillingName", Utilities.DBValue(CompanyData.Item("BillingName")))
                .AddParameter("@SalesPersonKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("SalesPersonKey"), 0, ""), 0))
                .AddParameter("@TwitterID", Utilities.DBValue(CompanyData.Item("TwitterID")))
                .AddParameter("@ContactOwnerKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ContactOwnerKey"), 0, ""), 0))
                .AddParameter("@TitleRateSheetKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("TitleRateSheetKey"), 0, ""), 0))
                .AddParameter("@BillingEmailContact", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("BillingEmailContact"), 0, ""), 0))
                .AddParameter("@ParentCompany", Utilities.OverrideBlank(CompanyData.Item("ParentCompany"), 0, ""))
                .AddParameter("@ParentCompanyKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ParentCompanyKey"), 0, ""), 0))
                .AddParameter("@ParentCompanyDivisionKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ParentCompanyDivisionKey"), 0, ""), 0))
                ' A CurrencyID of "0" is turned into an empty string before DBValue.
                .AddParameter("@CurrencyID", Utilities.DBValue(IIf(CompanyData.Item("CurrencyID") = "0", "", CompanyData.Item("CurrencyID"))))
                .AddParameter("@LayoutKey", Utilities.DBValue(CompanyData.Item("LayoutKey"), 0))
                .AddParameter("@NextCampaignNum", Utilities.DBValue(CompanyData.Item("NextCampaignNum")))
                .AddParameter("@DefaultARAccountKey", Utilities.DBValue(CompanyData.Item("DefaultARAccountKey"), 0))
                .AddParameter("@IncludeRetainerOnClientWorksheet", Utilities.OverrideBlank(CompanyData.Item("IncludeRetainerOnClientWorksheet"), 0, ""))
                .AddParameter("@EINNumber", Utilities.DBValue(CompanyData.Item("EINNumber")))
                .AddParameter("@EstimateLaborTaxable", estimateLaborTaxable)
                .AddParameter("@UserKey", userKey)
                .AddParameter("@ProjectManagerKey", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ProjectManagerKey"), 0, ""), 0))
                .AddParameter("@DoNotUse", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("DoNotUse"), 0, ""), 0))
                .AddParameter("@CCReceipts", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("CCReceipts"), 0, "")))
                .AddParameter("@DefaultProjectsNonBillable", Utilities.OverrideBlank(CompanyData.Item("DefaultProjectsNonBillable"), 0, ""))
                .AddParameter("@FixedFeeAddProjectLine", Utilities.OverrideBlank(CompanyData.Item("FixedFeeAddProjectLine"), 0, ""))
                .AddParameter("@ForecastForceToFF", Utilities.OverrideBlank(CompanyData.Item("ForecastForceToFF"), 0, ""))
                .AddParameter("@AllTrackBudgetTasksOnInvoice ", Utilities.OverrideNull(CompanyData.Item("AllTrackBudgetTasksOnInvoice"), 0))
                .AddParameter("@ActiveClient", Utilities.OverrideBlank(CompanyData.Item("ActiveClient"), 1, ""))
                .AddParameter("@ACHAccountType", Utilities.OverrideBlank(CompanyData.Item("ACHAccountType"), String.Empty))
                .AddParameter("@ACHNameOnAccount", Utilities.OverrideBlank(CompanyData.Item("ACHNameOnAccount"), String.Empty))
                .AddParameter("@ACHRoutingNumber", ACHRoutingNumber)
                .AddParameter("@ACHAccountNumber", ACHAccountNumber)
                .AddParameter("@ACHReceipts", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("ACHReceipts"), 0, "")))
                .AddParameter("@AvalaraTaxExempt", Utilities.DBValue(Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxExempt"), 0, "")))
                .AddParameter("@AvalaraTaxExemptReason", Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxExemptReason"), String.Empty))
                ' The tax code key and the six key-people values are sent as explicitly typed int
                ' parameters; the tax code is 0 when blank.
                .AddParameter("@AvalaraTaxCodeKey", SqlDbType.Int, 16, Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxCodeKey"), 0, ""))
                .AddParameter("@RequireCommentsOnTime", Utilities.OverrideBlank(CompanyData.Item("RequireCommentsOnTime"), 0, ""))
                .AddParameter("@KeyPeople1", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople1")))
                .AddParameter("@KeyPeople2", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople2")))
                .AddParameter("@KeyPeople3", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople3")))
                .AddParameter("@KeyPeople4", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople4")))
                .AddParameter("@KeyPeople5", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople5")))
                .AddParameter("@KeyPeople6", SqlDbType.Int, 10, Utilities.DBValue(CompanyData.Item("KeyPeople6")))

                .ExecNonQuery("sptCompanyUpdateClient")
                ' A negative return is an error code. It is appended and the method returns at
                ' once, before GL access, WebDAV, services, custom fields, card data or logs are
                ' touched.
                If .ReturnValue < 0 Then
                    appendError(.ReturnValue.ToString, "row")
                    Return setResponse()
                End If

                ' Otherwise the return value is the client's key, which is the new key after an
                ' insert. Every later step uses it, and it is sent back as CompanyKey.
                cKey = .ReturnValue
                data("CompanyKey") = cKey
                db.RemoveParameters()
                db.AddParameter("@Entity", "tCompany")
                db.AddParameter("@EntityKey", cKey)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@CheckForExistingRow", 1)
                ' Default GL company access rows are inserted on both insert and update, with
                ' CheckForExistingRow set to 1.
                db.ExecNonQuery("sptGLCompanyAccessInsertDefaults")

                ' Folder names come from sptCompanyWebDavSafeFolders when it returns a row, and
                ' from the raw ID and name otherwise; the draraLixClientFolder customization flag
                ' is passed to it. Any exception from the WebDAV rename is caught and ignored, so
                ' the client save still completes.
                If checkRename Then
                    Dim newClientID As String = newCustomerID
                    Dim newClientName As String = newCompanyName

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", cKey)
                    db.AddParameter("@DraraLixCustomization", Utilities.DBBoolValue(hasCustomization("draraLixClientFolder")))
                    Dim dr As DataRow = db.ExecuteDataRow("sptCompanyWebDavSafeFolders")
                    If dr IsNot Nothing Then
                        newClientID = Utilities.OverrideNull(dr("WebDavClientID"))
                        newClientName = Utilities.OverrideNull(dr("WebDavCompanyName"))
                    End If

                    Try
                        Dim webdav As New GALTEVIO.Framework.WebDAV(userKey, companyKey, Web.HttpContext.Current.Server)
                        webdav.clientChanged(oldWebDavClientID, newClientID, oldWebDavCompanyName, newClientName)
                    Catch ex As Exception
                    End Try
                End If

                ' Client Services
                If cKey > 0 Then

                    ' Client services are replaced, not merged: every row for the client is
                    ' deleted, then one insert runs per comma-separated key. An empty ServiceKeys
                    ' still splits into one empty element, which is passed to the insert.
                    Dim sql As String = "DELETE FROM tClientServices WHERE CompanyKey = " & cKey.ToString
                    db.ExecNonQuery(CommandType.Text, sql)

                    Dim serviceKeys As Array = Utilities.OverrideBlank(CompanyData.Item("ServiceKeys"), String.Empty).Split(",")
                    For Each serviceKey As Object In serviceKeys
                        db.RemoveParameters()
                        db.AddParameter("@CompanyKey", cKey)
                        db.AddParameter("@ServiceKey", serviceKey)
                        db.ExecNonQuery("sptClientServiceInsert")
                    Next


                    ' The change log needs the prior row, so these entries are written only when
                    ' one was found.
                    If Not priorRow Is Nothing Then
                        ' Tax code cases, by prior and new key: prior 12 and new 15 logs changed
                        ' from/to; prior 12 and new 0 logs removed; prior 0 and new 15 logs
                        ' updated to. The codes are looked up by key for the message text.
                        If Utilities.OverrideBlank(priorRow("AvalaraTaxCodeKey"), 0, "") <> Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxCodeKey"), 0, "") Then
                            If (Utilities.OverrideNull(CompanyData.Item("AvalaraTaxCodeKey"), 0) <> Utilities.OverrideNull(priorRow("AvalaraTaxCodeKey"), 0)) And Utilities.OverrideBlank(priorRow("AvalaraTaxCodeKey"), 0, "") > 0 Then
                                If Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxCodeKey"), 0, "") > 0 Then
                                    adjustedAvalaraTaxCodeLogEntry = "Avalara Tax Code was changed from '" & dl.GetAvalaraTaxCode(Utilities.OverrideBlank(priorRow("AvalaraTaxCodeKey"), 0, "")) & "' to '" & dl.GetAvalaraTaxCode(Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxCodeKey"), 0, "")) & "'"
                                Else
                                    adjustedAvalaraTaxCodeLogEntry = "Avalara Tax Code '" & dl.GetAvalaraTaxCode(Utilities.OverrideBlank(priorRow("AvalaraTaxCodeKey"), 0, "")) & "' was removed"
                                End If
                                dl.LogEvent(companyKey, userKey, "Client", cKey, "Avalara Tax Code Changed", , adjustedAvalaraTaxCodeLogEntry, Utilities.DBValue(CompanyData.Item("CompanyName")), "")
                            ElseIf (Utilities.OverrideNull(CompanyData.Item("AvalaraTaxCodeKey"), 0) <> Utilities.OverrideNull(priorRow("AvalaraTaxCodeKey"), 0)) And Utilities.OverrideBlank(priorRow("AvalaraTaxCodeKey"), 0, "") = 0 Then
                                adjustedAvalaraTaxCodeLogEntry = "Avalara Tax Code was updated to '" & dl.GetAvalaraTaxCode(Utilities.OverrideBlank(CompanyData.Item("AvalaraTaxCodeKey"), 0, "")) & "'"
                                dl.LogEvent(companyKey, userKey, "Client", cKey, "Avalara Tax Code Changed", , adjustedAvalaraTaxCodeLogEntry, Utilities.DBValue(CompanyData.Item("CompanyName")), "")
                            End If
                        End If
                        Dim logEntry As String

                        ' Client ID and company name changes are compared as blank-normalised
                        ' text, and each change gets its own log entry.
                        If Utilities.OverrideBlank(priorRow("CustomerID"), "") <> Utilities.OverrideBlank(CompanyData.Item("CustomerID"), "") Then
                            logEntry = "Client ID was changed from '" & Utilities.OverrideBlank(priorRow("CustomerID"), "") & "' to '" & Utilities.OverrideBlank(CompanyData.Item("CustomerID"), "") & "'"
                            dl.LogEvent(companyKey, userKey, "Client", cKey, "Client ID Changed", , logEntry, Utilities.DBValue(CompanyData.Item("CompanyName")), Utilities.DBValue(CompanyData.Item("CustomerID")))
                        End If

                        If Utilities.OverrideBlank(priorRow("CompanyName"), "") <> Utilities.OverrideBlank(CompanyData.Item("CompanyName"), "") Then
                            logEntry = "Company Name was changed from '" & Utilities.OverrideBlank(priorRow("CompanyName"), "") & "' to '" & Utilities.OverrideBlank(CompanyData.Item("CompanyName"), "") & "'"
                            dl.LogEvent(companyKey, userKey, "Client", cKey, "Company Name Changed", , logEntry, Utilities.DBValue(CompanyData.Item("CompanyName")), Utilities.DBValue(CompanyData.Item("CustomerID")))
                        End If

                        ' A blank prior ActiveClient counts as 0 and a null new value counts as 1,
                        ' so a save without the flag on a row whose flag was blank logs the client
                        ' as made active.
                        If Utilities.OverrideBlank(priorRow("ActiveClient"), 0, "") <> Utilities.OverrideNull(CompanyData.Item("ActiveClient"), 1) Then
                            If Utilities.OverrideNull(CompanyData.Item("ActiveClient"), 1) = 1 Then
                                dl.LogEvent(companyKey, userKey, "Client", cKey, "Updated", , "Client " & CompanyData.Item("CompanyName") & " was made an active client", dl.GetUserName(userKey), "")
                            Else
                                dl.LogEvent(companyKey, userKey, "Client", cKey, "Updated", , "Client " & CompanyData.Item("CompanyName") & " was made not an active client", dl.GetUserName(userKey), "")
                            End If
                        End If

                    End If

                End If
            End With

            ' Custom field values are saved only when the main save produced no errors and the
            ' request carries CF. Each field's value is read from values under 'f' plus its
            ' FieldDefKey; for example, FieldDefKey 42 reads f42.
            If Not errorsExist And CompanyData.ContainsKey("CF") Then
                ' save the fields
                Dim fields As Object = CompanyData.Item("CF").Item("fields")
                Dim fieldValues As ASObject = CompanyData.Item("CF").Item("values")

                If fields.Length > 0 Then
                    For Each field In fields
                        db.RemoveParameters()
                        db.AddParameter("@Entity", "tCompany")
                        db.AddParameter("@EntityKey", cKey)
                        db.AddParameter("@FieldSetKey", field.Item("FieldSetKey"))
                        db.AddParameter("@FieldDefKey", field.Item("FieldDefKey"))
                        db.AddParameter("@FieldValue", Utilities.DBValue(fieldValues.Item("f" & field.Item("FieldDefKey"))))
                        db.AddParameter("@UserKey", userKey)
                        db.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                    Next
                End If
            End If

            ' Save Credit Card
            If Not errorsExist And cKey > 0 Then
                ' A card number containing '*' is the masked value sent by getCompany and is
                ' passed on as '*' instead of being encrypted; any other non-blank number is
                ' encrypted. The card update runs on every save without errors, even when the card
                ' fields are blank.
                Dim ccNum As String = Utilities.OverrideBlank(CompanyData.Item("CCNumber"))
                If ccNum.Length > 0 Then
                    If ccNum.IndexOf("*") >= 0 Then
                        ccNum = "*"
                    Else
                        ccNum = Utilities.Encrypt(ccNum)
                    End If
                End If
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", cKey)
                db.AddParameter("@CardHolderName", Utilities.DBValue(CompanyData.Item("CardHolderName")))
                db.AddParameter("@CCNumber", Utilities.DBValue(ccNum))
                db.AddParameter("@ExpMonth", Utilities.DBValue(CompanyData.Item("ExpMonth")))
                db.AddParameter("@ExpYear", Utilities.DBValue(CompanyData.Item("ExpYear")))
                db.AddParameter("@CVV", Utilities.DBValue(CompanyData.Item("CVV")))
                db.ExecNonQuery("sptCompanyUpdateCC")

            End If
            If Not errorsExist Then
                ' The new-client notification is sent only when the company became a client in
                ' this save and nothing failed, with 'Client' as the origin.
                If wasLead Then
                    Notifications.notifyNewClient(companyKey, userKey, userEmail, cKey, originUniqueIDToAddress)
                End If
            End If

            ' GL access is replaced from glAccessdata only when updateGLAccess is set.
            If Not errorsExist And updateGLAccess Then
                updateGLCompanyAccess(parms.Item("glAccessdata"), "tCompany", cKey)
            End If

            If Not errorsExist Then
                Dim uData As New ASObject
                uData = Utilities.getASObjectFromDataRow(dl.GetUserRow(userKey), False)
                ' The final log entry says Inserted when wasLead is set and Updated otherwise, so
                ' a new row without a CustomerID is logged as Updated.
                If wasLead Then
                    dl.LogEvent(companyKey, userKey, "Client", cKey, "Inserted", , "Client " & Utilities.DBValue(CompanyData.Item("CompanyName")) & " was created", Utilities.DBValue(CompanyData.Item("CompanyName")), Utilities.DBValue(CompanyData.Item("CustomerID")))
                Else
                    dl.LogEvent(companyKey, userKey, "Client", cKey, "Updated", , "Client " & Utilities.DBValue(CompanyData.Item("CompanyName")) & " was updated", Utilities.DBValue(CompanyData.Item("CompanyName")), Utilities.DBValue(CompanyData.Item("CustomerID")))
                End If

            End If
            Return setResponse()

        End Function

        ''' <summary>
        ''' Applies a batch of product edits in the order deleted, updated, inserted, all through
        ''' sptClientProductUpdate; deletes pass Action 'delete' with the other fields nulled. A
        ''' failing row appends an error tagged with its key, and the batch continues. Each inserted
        ''' row adds a keyMap entry mapping its key from the request to the key returned by the
        ''' procedure.
        ''' </summary>
        Public Function updateClientProducts(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("clientKey"), 0, "")
            Dim items As ASObject = parms.Item("items")
            Dim keyMap As New ArrayList

            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            ' Inside these loops, data names the current item and hides the response data member.
            For Each data As ASObject In items.Item("deletedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientProductKey", data.Item("ClientProductKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@ProductName", DBNull.Value)
                db.AddParameter("@ProductID", DBNull.Value)
                db.AddParameter("@ClientDivisionKey", DBNull.Value)
                db.AddParameter("@Active", DBNull.Value)
                db.AddParameter("@Action", "delete")
                db.ExecNonQuery("sptClientProductUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", data.Item("ClientProductKey"), "clientProducts")
                End If
            Next
            For Each data As ASObject In items.Item("updatedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientProductKey", data.Item("ClientProductKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@ProductName", Utilities.OverrideBlank(data.Item("ProductName")))
                db.AddParameter("@ProductID", Utilities.DBValue(data.Item("ProductID")))
                db.AddParameter("@ClientDivisionKey", Utilities.DBValue(data.Item("ClientDivisionKey"), 0))
                db.AddParameter("@Active", Utilities.OverrideBlank(data.Item("Active"), 0, ""))
                db.AddParameter("@Action", DBNull.Value)
                db.ExecNonQuery("sptClientProductUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", data.Item("ClientProductKey"), "clientProducts")
                End If
            Next
            For Each _data As ASObject In items.Item("insertedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientProductKey", _data.Item("ClientProductKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@ProductName", Utilities.OverrideBlank(_data.Item("ProductName")))
                db.AddParameter("@ProductID", Utilities.DBValue(_data.Item("ProductID")))
                db.AddParameter("@ClientDivisionKey", Utilities.DBValue(_data.Item("ClientDivisionKey"), 0))
                db.AddParameter("@Active", Utilities.OverrideBlank(_data.Item("Active"), 0, ""))
                db.AddParameter("@Action", DBNull.Value)
                db.ExecNonQuery("sptClientProductUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", _data.Item("ClientProductKey"), "clientProducts")
                Else
                    ' Each entry pairs the ClientProductKey from the request with the ReturnValue,
                    ' under the 'lines' kind.
                    keyMap.Add(Utilities.getKeyMapItem(_data.Item("ClientProductKey"), db.ReturnValue, "lines"))
                End If
            Next

            response("keyMap") = keyMap.ToArray()
            Return setResponse()

        End Function

        ''' <summary>
        ''' Same batch pattern as updateClientProducts, applied to divisions through
        ''' sptClientDivisionUpdate, with keyMap entries for inserted divisions.
        ''' </summary>
        Public Function updateClientDivisions(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            Dim clientKey As Long = Utilities.OverrideBlank(parms.Item("clientKey"), 0, "")
            Dim items As ASObject = parms.Item("items")
            Dim keyMap As New ArrayList

            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            For Each data As ASObject In items.Item("deletedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientDivisionKey", data.Item("ClientDivisionKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@DivisionName", DBNull.Value)
                db.AddParameter("@DivisionID", DBNull.Value)
                db.AddParameter("@ProjectNumPrefix", DBNull.Value)
                db.AddParameter("@NextProjectNum", DBNull.Value)
                db.AddParameter("@Active", DBNull.Value)
                db.AddParameter("@Action", "delete")
                db.ExecNonQuery("sptClientDivisionUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", data.Item("ClientDivisionKey"), "clientDivisions")
                End If
            Next
            For Each data As ASObject In items.Item("updatedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientDivisionKey", data.Item("ClientDivisionKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@DivisionName", Utilities.OverrideBlank(data.Item("DivisionName")))
                db.AddParameter("@DivisionID", Utilities.DBValue(data.Item("DivisionID")))
                db.AddParameter("@ProjectNumPrefix", Utilities.DBValue(data.Item("ProjectNumPrefix")))
                db.AddParameter("@NextProjectNum", Utilities.DBValue(data.Item("NextProjectNum"), 0))
                db.AddParameter("@Active", Utilities.OverrideBlank(data.Item("Active"), 0, ""))
                db.AddParameter("@Action", DBNull.Value)
                db.ExecNonQuery("sptClientDivisionUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", data.Item("ClientDivisionKey"), "clientDivisions")
                End If
            Next
            For Each _data As ASObject In items.Item("insertedItems")
                db.RemoveParameters()
                db.AddParameter("@ClientDivisionKey", _data.Item("ClientDivisionKey"))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ClientKey", clientKey)
                db.AddParameter("@DivisionName", Utilities.OverrideBlank(_data.Item("DivisionName")))
                db.AddParameter("@DivisionID", Utilities.DBValue(_data.Item("DivisionID")))
                db.AddParameter("@ProjectNumPrefix", Utilities.DBValue(_data.Item("ProjectNumPrefix")))
                db.AddParameter("@NextProjectNum", Utilities.DBValue(_data.Item("NextProjectNum"), 0))
                db.AddParameter("@Active", Utilities.OverrideBlank(_data.Item("Active"), 0, ""))
                db.AddParameter("@Action", DBNull.Value)
                db.ExecNonQuery("sptClientDivisionUpdate")
                If db.ReturnValue < 0 Then
                    appendError(db.ReturnValue, "row", _data.Item("ClientDivisionKey"), "clientDivisions")
                Else
                    keyMap.Add(Utilities.getKeyMapItem(_data.Item("ClientDivisionKey"), db.ReturnValue, "lines"))
                End If
            Next

            response("keyMap") = keyMap.ToArray()
            Return setResponse()

        End Function

        ' this method does not require an access check since it is only called by the above updateData method after validating access 
        Private Sub updateGLCompanyAccess(ByVal glcompanies As Array, ByVal entity As String, ByVal entityKey As Long)
            Dim Result As Long
            Dim vSQL As String = ""

            ' Replaces the access list: every row for this owner, entity and key is deleted, then
            ' each given GLCompanyKey is inserted, with a null key inserted as 0. An empty array
            ' leaves the entity with no access rows.
            vSQL = "delete tGLCompanyAccess where CompanyKey = " & companyKey
            vSQL = vSQL & " and Entity = '" & entity & "' "
            vSQL = vSQL & " and EntityKey = " & entityKey
            db.RemoveParameters()

            db.ExecNonQuery(CommandType.Text, vSQL, True)
            Dim i As Long
            For i = 0 To (glcompanies.Length - 1)
                Dim Data As ASObject = CType(glcompanies(i), ASObject)
                Result = Utilities.OverrideNull(Data.Item("GLCompanyKey"), 0)
                db.RemoveParameters()
                db.AddParameter("@Entity", entity)
                db.AddParameter("@EntityKey", entityKey)
                db.AddParameter("@GLCompanyKey", Result)
                db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)

            Next
        End Sub

        ''' <summary>
        ''' Bulk edit of several clients. Every key must pass checkAccess, and without
        ''' editOtherCompanies every client must be owned by the caller. One UPDATE then sets each
        ''' option whose flag is on, and custom fields are saved per client and per flagged field.
        ''' Any exception, such as a non-numeric key, is caught and reported as a row error carrying
        ''' its message.
        ''' </summary>
        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Try
                Dim options As ASObject = parms.Item("options")
                Dim keys As String = parms.Item("keys")
                Dim CMFolderKey As Long = Utilities.OverrideBlank(options.Item("CMFolderKey"), 0, "")
                Dim clientKeyAry As Array = keys.Split(",")
                Dim sqlKey As String
                Dim keyList As New List(Of String)
                For Each clientKey As Object In clientKeyAry
                    ' Keys are converted with CLng and rebuilt, so the IN list holds only numbers,
                    ' and one failed access check rejects the whole request.
                    If Not checkAccess("tCompany", CLng(clientKey)) Then Return setResponseAccessDenied()
                    keyList.Add(CLng(clientKey).ToString)
                Next
                keys = String.Join(",", keyList)
                sqlKey = "SELECT CompanyKey, ContactOwnerKey, CMFolderKey, CustomFieldKey FROM tCompany WHERE CompanyKey IN (" & keys & ")"
                Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sqlKey)
                If Not hasRight("editOtherCompanies") Then
                    ' Make sure you're not updating companies you don't own.
                    dv.RowFilter = "ContactOwnerKey <> " & userKey
                    ' The filter keeps only rows owned by someone else; if any remain, error -200
                    ' is returned and nothing is updated.
                    If dv.Count > 0 Then
                        appendError("-200", "row")
                        Return response
                    End If
                End If
                ' The SET list is built by appending 'column = value' pairs, each preceded by a
                ' comma when the list is not empty. For example, changing owner and office gives
                ' 'ContactOwnerKey = 5, OfficeKey = 2'.
                Dim sql As String = ""
                If CType(options.Item("changeCompanyOwner"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "ContactOwnerKey = " & Utilities.SQLValue(options.Item("ContactOwnerKey"))
                End If
                If CType(options.Item("changeGLCompany"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "GLCompanyKey = " & Utilities.SQLValue(options.Item("GLCompanyKey"))
                End If
                If CType(options.Item("changeOffice"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "OfficeKey = " & Utilities.SQLValue(options.Item("OfficeKey"))
                End If
                If CType(options.Item("changeTeam"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "DefaultTeamKey = " & Utilities.SQLValue(options.Item("DefaultTeamKey"))
                End If
                If CType(options.Item("changeBillingManager"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "BillingManagerKey = " & Utilities.SQLValue(options.Item("BillingManagerKey"))
                End If
                If CType(options.Item("changeAccountManager"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    ' The value falls back to the AccountMangerKey option when AccountManagerKey
                    ' is Nothing.
                    sql = sql & "AccountManagerKey = " & Utilities.SQLValue(If(options.Item("AccountManagerKey"), options.Item("AccountMangerKey")))
                End If
                If CType(options.Item("changeProjectManager"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "ProjectManagerKey = " & Utilities.SQLValue(options.Item("ProjectManagerKey"))
                End If

                If CType(options.Item("changeProjectColor"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "ProjectColor = " & Utilities.SQLValue(options.Item("ProjectColor"))
                End If
                If CType(options.Item("changeGetRateFrom"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "GetRateFrom = " & Utilities.SQLValue(options.Item("GetRateFrom"))
                    ' When GetRateFrom is changed to any value other than 5, TimeRateSheetKey is
                    ' cleared to NULL in the same statement.
                    If Utilities.SQLValue(options.Item("GetRateFrom")) <> 5 Then
                        If sql.Length > 0 Then
                            sql = sql & ", "
                        End If
                        sql = sql & "TimeRateSheetKey = NULL"
                    End If
                End If
                ' For HourlyRate, TimeRateSheetKey, TitleRateSheetKey, ItemMarkup, IOCommission,
                ' BCCommission and ItemRateSheetKey, the option value itself is the flag once
                ' converted to Boolean, so a value of 0 is never written.
                If CType(options.Item("HourlyRate"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "HourlyRate = " & Utilities.SQLValue(options.Item("HourlyRate"))
                End If
                If CType(options.Item("TimeRateSheetKey"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "TimeRateSheetKey = " & Utilities.SQLValue(options.Item("TimeRateSheetKey"))
                End If
                If CType(options.Item("TitleRateSheetKey"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "TitleRateSheetKey = " & Utilities.SQLValue(options.Item("TitleRateSheetKey"))
                End If
                If CType(options.Item("changeLockLaborRate"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "LockLaborRate = " & Utilities.SQLValue(options.Item("LockLaborRate"))
                End If
                If CType(options.Item("changeRequireCommentsOnTime"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "RequireCommentsOnTime = " & Utilities.SQLValue(options.Item("RequireCommentsOnTime"))
                End If
                ' Item Markup Section
                If CType(options.Item("changeGetMarkupFrom"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "GetMarkupFrom = " & Utilities.SQLValue(options.Item("GetMarkupFrom"))
                End If
                If CType(options.Item("ItemMarkup"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "ItemMarkup = " & Utilities.SQLValue(options.Item("ItemMarkup"))
                End If
                If CType(options.Item("IOCommission"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "IOCommission = " & Utilities.SQLValue(options.Item("IOCommission"))
                End If
                If CType(options.Item("BCCommission"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "BCCommission = " & Utilities.SQLValue(options.Item("BCCommission"))
                End If
                If CType(options.Item("ItemRateSheetKey"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "ItemRateSheetKey = " & Utilities.SQLValue(options.Item("ItemRateSheetKey"))
                End If
                If CType(options.Item("changeLockMarkupFrom"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "LockMarkupFrom = " & Utilities.SQLValue(options.Item("LockMarkupFrom"))
                End If
                If CType(options.Item("changeEstimateLaborTaxable"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    ' Estimate-taxable, template and layout values go through OverrideBlank with 0
                    ' for blank, not through SQLValue.
                    sql = sql & "EstimateLaborTaxable = " & Utilities.OverrideBlank(options.Item("EstimateLaborTaxable"), 0, "")
                End If
                If CType(options.Item("changeEstimateTemplate"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "EstimateTemplateKey = " & Utilities.OverrideBlank(options.Item("EstimateTemplateKey"), 0, "")
                End If
                If CType(options.Item("changeInvoiceTemplate"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "InvoiceTemplateKey = " & Utilities.OverrideBlank(options.Item("InvoiceTemplateKey"), 0, "")
                End If
                If CType(options.Item("changeLayout"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    sql = sql & "LayoutKey = " & Utilities.OverrideBlank(options.Item("LayoutKey"), 0, "")
                End If
                If CType(options.Item("changeCompanyActive"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    ' The active and retainer flags are written only as 0 or 1: 0 stays 0 and any
                    ' other value becomes 1.
                    If CType(options.Item("CompanyActive"), Integer) = 0 Then
                        sql = sql & "ActiveClient = 0"
                    Else
                        sql = sql & "ActiveClient = 1"
                    End If
                End If
                If CType(options.Item("changeIncludeRetainerOnClientWorksheets"), Boolean) Then
                    If sql.Length > 0 Then
                        sql = sql & ", "
                    End If
                    If CType(options.Item("IncludeRetainerOnClientWorksheets"), Integer) = 0 Then
                        sql = sql & "IncludeRetainerOnClientWorksheet = 0"
                    Else
                        sql = sql & "IncludeRetainerOnClientWorksheet = 1"
                    End If
                End If

                ' When no flag is set, no UPDATE runs; otherwise one statement applies to every
                ' key at once.
                If sql.Length > 0 Then
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET " & sql & " WHERE CompanyKey in (" & keys & ")", True)
                End If

                If options.ContainsKey("CF") Then
                    ' save the fields
                    Dim fields As Object = options.Item("CF").Item("fields")
                    Dim fieldValues As ASObject = options.Item("CF").Item("values")

                    ' For each client and each field, a value is saved only when the option
                    ' 'change' plus FieldDefKey equals 1; for example, change42 = 1 writes f42 to
                    ' every selected client.
                    If fields.Length > 0 Then
                        Dim keyAray() = keys.Split(",")
                        Dim fieldKey = ""
                        For x As Long = 0 To keyAray.Length - 1
                            Dim clientKey As Long = keyAray.GetValue(x)
                            For Each field In fields
                                fieldKey = "change" + field.Item("FieldDefKey").ToString
                                If options.Item(fieldKey) = 1 Then
                                    db.RemoveParameters()
                                    db.AddParameter("@Entity", "tCompany")
                                    db.AddParameter("@EntityKey", clientKey)
                                    db.AddParameter("@FieldSetKey", field.Item("FieldSetKey"))
                                    db.AddParameter("@FieldDefKey", field.Item("FieldDefKey"))
                                    db.AddParameter("@FieldValue", Utilities.DBValue(fieldValues.Item("f" & field.Item("FieldDefKey"))))
                                    db.AddParameter("@UserKey", userKey)
                                    db.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                                End If
                            Next
                        Next
                    End If

                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Pushes the client's default rates to its projects. GetLaborRateFrom 1 selects labor
        ''' rates and any other value selects item markup and commissions. rbgActive is passed as
        ''' the Active filter, and the procedure's result table is returned under Projects.
        ''' </summary>
        Public Function updateProjectFromDefaults(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            If Not hasRight("prjInfo") Then Return setResponseAccessDenied()

            Dim company As ASObject = parms.Item("company")
            Dim options As ASObject = parms.Item("defaultOptions")

            If options.Item("GetLaborRateFrom") = 1 Then
                With db
                    .RemoveParameters()
                    .AddParameter("CompanyKey", companyKey)
                    .AddParameter("ClientKey", company.Item("CompanyKey"))
                    .AddParameter("GetRateFrom", company.Item("GetRateFrom"))
                    .AddParameter("TimeRateSheetKey", Utilities.OverrideBlank(company.Item("TimeRateSheetKey"), 0, ""))
                    .AddParameter("TitleRateSheetKey", Utilities.OverrideBlank(company.Item("TitleRateSheetKey"), 0, ""))
                    .AddParameter("HourlyRate", company.Item("HourlyRate"))
                    .AddParameter("Active", options.Item("rbgActive"))
                    dt = .ExecuteDataTable("sptCompanyUpdateProjectLaborFromDefaults") ' update labor rates
                End With
            Else
                With db
                    .RemoveParameters()
                    .AddParameter("Companykey", companyKey)
                    .AddParameter("Clientkey", company.Item("CompanyKey"))
                    .AddParameter("Getmarkupfrom", company.Item("GetMarkupFrom"))
                    .AddParameter("ItemRateSheetKey", Utilities.OverrideBlank(company.Item("ItemRateSheetKey"), 0, ""))
                    .AddParameter("ItemMarkup", Utilities.OverrideBlank(company.Item("ItemMarkup"), 0.0#, "", 2))
                    .AddParameter("IOCommission", Utilities.OverrideBlank(company.Item("IOCommission"), 0.0#, "", 2))
                    .AddParameter("BCCommission", Utilities.OverrideBlank(company.Item("bccommission"), 0.0#, "", 2))
                    .AddParameter("Active", options.Item("rbgActive"))
                    dt = .ExecuteDataTable("sptCompanyUpdateProjectMarkupFromDefaults") ' update item markup
                End With

            End If
            data.Add("Projects", dt)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Recalculates the rate on a project's unbilled time entries, then rolls the project up.
        ''' The project must belong to the caller's firm, otherwise access is denied.
        ''' </summary>
        Public Function recalcLaborRates(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            If Not hasRight("prjInfo") Then Return setResponseAccessDenied()

            Dim projkey As Long = Utilities.OverrideBlank(parms.Item("projectKey"), 0, "")

            ' check project
            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@ProjectKey", projkey)
                If Utilities.OverrideNull(.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM tProject (nolock) WHERE CompanyKey = @CompanyKey AND ProjectKey = @ProjectKey"), 0) = 0 Then
                    Return setResponseAccessDenied()
                End If
            End With

            Dim options As ASObject = parms.Item("options")

            ' multi options
            Dim iRecalcPostedToWIP As Integer = Utilities.OverrideBlank(options.Item("RecalcPostedToWIP"), 0, "")
            ' DateRange 'All', the default when blank, leaves out the date parameters; any other
            ' value passes StartDate and EndDate from options.
            Dim dateRange As String = Utilities.OverrideBlank(options.Item("DateRange"), "All")

            Dim recalcLaborRate As Boolean = False

            With db
                .RemoveParameters()
                .AddParameter("@ProjectKey", projkey)
                .AddParameter("@OnlyUnbilled", 1)

                If dateRange <> "All" Then
                    .AddParameter("@StartDate", options.Item("StartDate"))
                    .AddParameter("@EndDate", options.Item("EndDate"))
                End If

                Dim dv As DataView = .ExecuteDataView("spvWIP_TimeGetProject")

                ' RecalcPostedToWIP 0 limits the run to entries posted neither into nor out of
                ' WIP; any other value also includes entries posted into WIP, as long as they are
                ' not posted out.
                If iRecalcPostedToWIP = 0 Then
                    dv.RowFilter = "WIPPostingInKey = 0 and WIPPostingOutKey = 0"
                Else
                    dv.RowFilter = "WIPPostingOutKey = 0"
                End If


                Dim tWIPKey As Long
                Dim HourlyRate As Double

                For Each dr As DataRowView In dv
                    tWIPKey = Utilities.OverrideNull(dr("WIPPostingInKey"), 0)

                    'Call stored procedure to get the current correct rate
                    .RemoveParameters()
                    .AddParameter("@UserKey", dr("UserKey"))
                    .AddParameter("@ProjectKey", dr("ProjectKey"))
                    .AddParameter("@TaskKey", dr("TaskKey"))
                    .AddParameter("@ServiceKey", dr("ServiceKey"))
                    .AddParameter("@RateLevel", dr("RateLevel"))

                    ' The rate comes back through the @oHourlyRate output parameter, and null
                    ' becomes 0.
                    .AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)
                    .ExecNonQuery("sptTimeGetRate")
                    HourlyRate = Utilities.OverrideNull(.GetParameterValue("@oHourlyRate"), 0.0#, 2)

                    ' Entries not posted into WIP are updated in place with sptTimeUpdate. Entries
                    ' posted in go through sptTimeUpdateTransfer with the options TransferDate and
                    ' RecalcLaborRate 1.
                    If tWIPKey = 0 Then
                        .RemoveParameters()
                        .AddParameter("@TimeKey", dr("TimeKey"))
                        .AddParameter("@ProjectKey", dr("ProjectKey"))
                        .AddParameter("@TaskKey", dr("TaskKey"))
                        .AddParameter("@ServiceKey", dr("ServiceKey"))
                        .AddParameter("@RateLevel", dr("RateLevel"))
                        .AddParameter("@ActualRate", HourlyRate)
                        .ExecNonQuery("sptTimeUpdate")
                    Else
                        ' update transfer tables
                        .RemoveParameters()
                        .AddParameter("@TimeKey", dr("TimeKey"))
                        .AddParameter("@ServiceKey", dr("ServiceKey"))
                        .AddParameter("@RateLevel", dr("RateLevel"))
                        .AddParameter("@ActualRate", HourlyRate)
                        .AddParameter("@TransferDate", Utilities.DBValue(options.Item("TransferDate")))
                        .AddParameter("@Comments", DBNull.Value)
                        .AddParameter("@RecalcLaborRate", 1)
                        .ExecNonQuery("sptTimeUpdateTransfer")
                    End If

                    recalcLaborRate = True
                Next
            End With

            ' The project rollup runs once after the loop, and only when at least one entry was
            ' recalculated.
            If recalcLaborRate Then
                Dim roll As New Functions
                roll.ProjectRollup(0, projkey)
            End If

            ' Ends with setEndTime and returns response directly.
            setEndTime()
            Return response
        End Function
        ''' <summary>
        ''' Sends the given address to the AvaTax resolveAddress call, first copying it into the
        ''' lower camel case keys that call takes. On error, data.error holds the message and detail
        ''' joined by ' - '; on success, the first validated address, if any, is returned under
        ''' validatedAddress.
        ''' </summary>
        Public Function validateAddress(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim companyAddress As ASObject = parms.Item("companyAddress")

            Dim address As ASObject = New ASObject
            address.Item("address1") = companyAddress.Item("Address1")
            address.Item("address2") = companyAddress.Item("Address2")
            address.Item("address3") = companyAddress.Item("Address3")
            address.Item("city") = companyAddress.Item("City")
            address.Item("state") = companyAddress.Item("State")
            address.Item("postalCode") = companyAddress.Item("PostalCode")
            address.Item("country") = companyAddress.Item("Country")
            Dim sndb As New GALTEVIO.Framework.DBSession
            sndb.LoadUser(userKey)
            Dim avalara As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey)
            Dim avalaraResp As New GALTEVIO.Framework.AvaTaxResponse(Nothing)
            avalaraResp = avalara.resolveAddress(address)
            If avalaraResp.hasError Then
                data.Item("error") = avalaraResp.errorMessage + " - " + avalaraResp.errorDetailDescription
                Return setResponse()
            Else
                If CType(avalaraResp.resp, Hashtable).Item("validatedAddresses") IsNot Nothing Then
                    data.Item("validatedAddress") = CType(avalaraResp.resp, Hashtable).Item("validatedAddresses")(0)
                End If
                Return setResponse()
            End If

        End Function
        ''' <summary>
        ''' Deletes a client record and notifies the subscribed users.
        ''' </summary>
        ''' <param name="request"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function deleteData(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            ' Both the deleteCompanies right and access to this specific client are required.
            If Not hasRight("deleteCompanies") Then Return setResponseAccessDenied()
            Dim u As New GALTEVIO.Framework.Utilities
            Dim clientKey As Long = u.OverrideBlank(parms.Item("clientKey"), 0, "")
            ' The name, ID and full row are read before the delete, so the log entry and the email
            ' can still use them afterwards.
            Dim companyName As String = dl.GetCompanyName(clientKey)
            Dim customerID As String = dl.GetCustomerID(clientKey)
            Dim isLead As Boolean = False
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
            Dim companyRow As DataRow = dl.GetCompanyRow(clientKey)
            Dim emailData As New ASObject
            emailData.Item("r") = u.getASObjectFromDataRow(companyRow)
            ' A new DAL instance is used here and hides the class db for the rest of the method,
            ' including the notification query.
            Dim db As New DAL
            db.RemoveParameters()

            db.AddParameter("@CompanyKey", clientKey)
            db.ExecNonQuery("sptCompanyDelete")
            ' Outcome mapping: a DAL error gives -1; a return of -13 gives the not-authorized
            ' message; anything below -15 gives the unexpected-error message tagged company; other
            ' negatives are appended as bare codes. Any error stops the method before logging and
            ' email.
            If db.ErrorCount = 0 Then

                If db.ReturnValue < 0 Then
                    If db.ReturnValue = -13 Then
                        appendError(db.ReturnValue.ToString & ": You are not authorized to delete the Company", "row")
                    ElseIf db.ReturnValue < -15 Then
                        appendError(db.ReturnValue.ToString & ": An unexpected error occurred when deleting the Company", "row", , "company")
                    Else
                        appendError(db.ReturnValue.ToString, "row")
                    End If
                End If
            Else
                appendError(-1, "row")
            End If
            If errorsExist Then Return setResponse()

            dl.LogEvent(companyKey, userKey, "Client", clientKey, "Deleted", , "Client " & companyName & " was deleted", companyName, "")
            '   New code to notify users...
            db.RemoveParameters()
            ' Recipients are the users subscribed to the NEWCLIENT notification for this firm and
            ' client, so the same subscribers hear of the deletion.
            db.AddParameter("@NotificationID", "NEWCLIENT")
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@EntityKey", clientKey)
            Dim dvNotify As DataView
            dvNotify = db.ExecuteDataView("sptNotificationIDCompanyList")

            Dim emailResult As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
            Dim email As ASObject = New ASObject
            email.Item("type") = "DELETECLIENT"

            With emailResult
                .from = userEmail
                .subject = .localizeSubject("|43493|A client has been deleted|", EmailV2.EmailType.ClientDeleted)
                For Each row As Object In dvNotify
                    Dim addToEmail As String = u.OverrideBlank(row.Item("Email"))
                    .addTo(addToEmail)
                Next
            End With

            ' processEmailPage builds the DELETECLIENT email using the row saved before the
            ' delete, and mail is sent only when it returns a positive value.
            If emailResult.processEmailPage(EmailV2.EmailType.ClientDeleted, clientKey, email, , emailData) > 0 Then
                emailResult.sendMail("newItems")
            End If
            emailResult = Nothing
            Return setResponse()

        End Function

    End Class

End Namespace
