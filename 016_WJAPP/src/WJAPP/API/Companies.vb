' Exposes company records over an HTTP-style API. Each verb handler inherits request state, the
' parsed body and the response helpers from APIBase. DELETE, POST and PUT take a batch in
' parms("array") of 1 to 100 items, handle each item on its own and append a per-item success or
' error, so one failing item does not stop the rest. GET chooses between search, recent and
' single-company lookup from the last path segment. Company and address keys go out through
' Encrypt and come back in through Decrypt.
Imports com.TheSilentGroup

Namespace WJAPP.API
''' <summary>
''' Route handler for companies: the base class dispatches to the overridden verb handlers, which
''' fill the shared data collection or append per-item results.
''' </summary>
Public Class Companies
    Inherits APIBase

    ''' <summary>
    ''' The stored path is read again in getHandler, whose mode depends on its last segment.
    ''' </summary>
    Sub New(path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes a batch of companies, each named by its encrypted key, through the company module.
    ''' </summary>
    Overrides Sub deleteHandler()
        Dim companyObj As New WJAPP.Modules.CM.Company
        ' One request object serves every item; its parameters are cleared at the top of each loop
        ' pass so keys from the previous item are not sent again.
        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Dim obj As New Fluorine.ASObject
        Dim result As Fluorine.ASObject

        ' The size check runs before any deletion, so a batch of 101 items deletes nothing and the
        ' whole request gets a 400 response.
        If parms("array").Length > 100 Then
            obj.Clear()
            obj.Add("error", responseErrors(-900, "company"))
            appendError(obj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        ' An empty array is rejected with its own code (-901) rather than returning an empty
        ' success.
        If parms("array").Length = 0 Then
            obj.Clear()
            obj.Add("error", responseErrors(-901, "company"))
            appendError(obj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        For Each dataObj In parms("array")
            ' obj is reused across items, so it is cleared first so that fields added for the
            ' previous item do not carry over.
            obj.Clear()
            ro.clearParams()
            ' The client sends the key in encrypted form; only the decrypted value goes to the
            ' module, as deletedCompanyKey.
            ro.addParam("deletedCompanyKey", Decrypt( u.OverrideBlank( dataObj("companyKey"))))
            result = companyObj.deleteCompany(ro)
            ' The response echoes the client's original encrypted key, not the decrypted one, so
            ' the caller can match each result to its request item.
            obj.Add("companyKey", dataObj("companyKey"))
            ' errorsExist is checked before accessDenied, so a denied or unknown key only yields
            ' the warning when the module reported no errors; both the error and the warning go
            ' through appendError, and only the third case counts as success.
            If companyObj.errorsExist Then
                obj.Add("error", responseErrors(result, "company", StatusCodes.BAD_REQUEST))
                appendError(obj)
            Else
                If companyObj.accessDenied Then
                    obj.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
                    appendError(obj)
                Else
                    appendSuccess(obj)
                End If

            End If
        Next dataObj

 
    End Sub

    ''' <summary>
    ''' Picks a mode from the last path segment, lower-cased: "search", "recent", or anything else
    ''' as a single-company lookup by companyKey. For example ".../companies/Search" gives "search".
    ''' </summary>
    Overrides Sub getHandler()
        Dim selectedCompanyKey As Long = 0
        Dim companyObj As New WJAPP.Modules.CM.Company(True)
        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)


        ' A path ending in "/" leaves an empty last segment, which matches neither keyword and
        ' falls through to the single-company branch.
        Dim pathSplit() = u.OverrideBlank(path).Split("/")
        Dim param As String = pathSplit(pathSplit.Length - 1).ToLower
        Dim isSearching As Boolean = (param = "search")
        Dim result As Fluorine.ASObject
        Dim dt As DataTable
        Dim addrDT As DataTable
        Dim companies As ArrayList
        If isSearching Then
            ' Search needs at least one query-string key; with none, nothing is added to data and
            ' the handler still exits below.
            If request.QueryString.HasKeys Then
                ro.clearParams()
                ro.addParam("searchText", u.OverrideBlank(request.QueryString("text")))
                ro.addParam("getSearch", 1)
                ro.addParam("getFavorites", u.OverrideBlank(request.QueryString("getFavorites"), 0, ""))
                ro.addParam("getRecents", u.OverrideBlank(request.QueryString("getRecents"), 0, ""))
                ro.addParam("recentCount", u.OverrideBlank(request.QueryString("recentCount"), 1, ""))
                ro.addParam("dateUpdated", u.OverrideBlank(request.QueryString("dateUpdated")))
                ' getList returns two tables under "data": searchResults with one row per company,
                ' and addresses, which is joined to those rows below.
                result = companyObj.getList(ro)
                dt = result("data")("searchResults")
                addrDT = result("data")("addresses")
                companies = New ArrayList
                For Each dr In dt.Rows
                    Dim addrData As New ArrayList
                    ' The address rows for each company are picked with a DataTable filter built
                    ' from the key, e.g. key 42 gives "CompanyKey=42", which is unquoted and so
                    ' relies on the key being numeric.
                    For Each d As DataRow In addrDT.Select("CompanyKey=" & dr("CompanyKey"))
                        Dim addrObj As New Fluorine.ASObject
                        Dim obj2 As New Fluorine.ASObject
                        ' Only the address key is encrypted; the other address columns go through
                        ' OverrideBlank.
                        obj2.Add("addressKey", Encrypt(d("AddressKey")))
                        obj2.Add("addressName", u.OverrideBlank(d("AddressName")))
                        obj2.Add("address1", u.OverrideBlank(d("Address1")))
                        obj2.Add("address2", u.OverrideBlank(d("Address2")))
                        obj2.Add("address3", u.OverrideBlank(d("Address3")))
                        obj2.Add("city", u.OverrideBlank(d("City")))
                        obj2.Add("state", u.OverrideBlank(d("State")))
                        obj2.Add("postalcode", u.OverrideBlank(d("PostalCode")))
                        obj2.Add("country", u.OverrideBlank(d("Country")))
                        ' Each address is wrapped in an object with a single "address" property,
                        ' so the list reads as [{address:{...}}, ...].
                        addrObj.Add("address", obj2)
                        addrData.Add(addrObj)
                    Next

                    ' A company with no matching address rows passes an empty list, which
                    ' generateCompanyResponse leaves out of the output.
                    companies.Add(generateCompanyResponse(u.getASObjectFromDataRow(dr), addrData))

                Next
                ' In list modes "company" holds an array, even when it contains a single result or
                ' none.
                data.Add("company", companies)

            End If
            ' Exiting here keeps a search request from running the recent and single-company
            ' branches.
            Exit Sub
        End If
        ' The flag is reused for the second keyword; at this point the path did not end in
        ' "search".
        isSearching = (param = "recent")
        If isSearching Then

            ' Recent mode does not need a query string: search text, favorites and date filter are
            ' fixed to empty and getRecents to 1, and only recentCount is taken from the request.
            ro.clearParams()
            ro.addParam("searchText", String.Empty)
            ro.addParam("getSearch", 1)
            ro.addParam("getFavorites", String.Empty)
            ro.addParam("getRecents", 1)
            ro.addParam("recentCount", u.OverrideBlank(request.QueryString("recentCount"), 1, ""))
            ro.addParam("dateUpdated", String.Empty)
            result = companyObj.getList(ro)
            dt = result("data")("searchResults")
            addrDT = result("data")("addresses")
            companies = New ArrayList
            ' Same company/address join and response shape as the search branch above.
            For Each dr In dt.Rows
                Dim addrData As New ArrayList
                For Each d As DataRow In addrDT.Select("CompanyKey=" & dr("CompanyKey"))
                    Dim addrObj As New Fluorine.ASObject
                    Dim obj2 As New Fluorine.ASObject
                    obj2.Add("addressKey", Encrypt(d("AddressKey")))
                    obj2.Add("addressName", u.OverrideBlank(d("AddressName")))
                    obj2.Add("address1", u.OverrideBlank(d("Address1")))
                    obj2.Add("address2", u.OverrideBlank(d("Address2")))
                    obj2.Add("address3", u.OverrideBlank(d("Address3")))
                    obj2.Add("city", u.OverrideBlank(d("City")))
                    obj2.Add("state", u.OverrideBlank(d("State")))
                    obj2.Add("postalcode", u.OverrideBlank(d("PostalCode")))
                    obj2.Add("country", u.OverrideBlank(d("Country")))
                    addrObj.Add("address", obj2)
                    addrData.Add(addrObj)
                Next

                companies.Add(generateCompanyResponse(u.getASObjectFromDataRow(dr), addrData))

            Next
            data.Add("company", companies)
            Exit Sub
        End If

        ' Single-company mode; any exception here, including a Decrypt or Long conversion failure
        ' on a bad key, becomes a 500 error through the Catch.
        Try

            ' Three separate paths end in responseInvalid: no query string at all, no companyKey
            ' parameter, or an empty companyKey.
            If Not request.QueryString.HasKeys Then
                responseInvalid()
            Else
                If Not request.QueryString("companyKey") Is Nothing Then
                    If request.QueryString("companyKey").Length > 0 Then
                        ' The decrypted value is stored in a Long, so a result that is not numeric
                        ' throws and lands in the Catch.
                        selectedCompanyKey = Decrypt(request.QueryString("companyKey"))
                        ro.clearParams()
                        ro.addParam("companyKey", selectedCompanyKey)
                        result = companyObj.getCompany(ro)
                        ' comp is the company record as an ASObject; addresses are attached to it
                        ' so generateCompanyResponse can read them back through comp("addresses").
                        Dim comp As Fluorine.ASObject = result("data")("company")

                        'add addresses
                        Dim list As New ArrayList
                        ' These column names are passed with the company's address table to
                        ' getArrayListFromDataTable.
                        list.Add("entitykey")
                        list.Add("ownercompanykey")
                        list.Add("companykey")

                        ' addressListCompany is a table in the getCompany result; its converted
                        ' rows become the company's address list.
                        Dim dtAddr As ArrayList = getArrayListFromDataTable(result("data")("addressListCompany"), list, Nothing)
                        comp.Add("addresses", dtAddr)

                        ' With isZap=1 the company is returned inside a one-element array and
                        ' without contacts, the same shape as the list modes; otherwise "company"
                        ' is a single object that also carries the contacts table.
                        If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                            Dim cData As New ArrayList
                            cData.Add(generateCompanyResponse(comp))
                            data.Add("company", cData)
                        Else

                            data.Add("company", generateCompanyResponse(comp, , result("data")("companyContacts")))
                        End If


                    Else
                        responseInvalid()

                    End If

                Else
                    responseInvalid()
                End If
            End If



        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500)

        Finally
            ' Both objects are released in Finally, so this runs on success, after responseInvalid
            ' and after an exception.
            companyObj = Nothing
            ro = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Converts a company record with database-style column names into the camelCase API shape; key
    ''' columns go through Encrypt and most other columns through OverrideBlank. addr is supplied by
    ''' the list modes and contactsTable by the single-company mode.
    ''' </summary>
    Private Function generateCompanyResponse(comp As Fluorine.ASObject, Optional addr As ArrayList = Nothing, Optional contactsTable As DataTable = Nothing) As Fluorine.ASObject
        Dim obj As New Fluorine.ASObject

        obj.Add("companyKey", Encrypt(comp("CompanyKey")))
        obj.Add("accountManagerKey", Encrypt(comp("AccountManagerKey")))
        obj.Add("contactOwnerName", u.OverrideBlank(comp("ContactOwnerName")))
        ' Dates are passed through as stored when present; a blank or missing date becomes "" so
        ' the property is always there.
        If u.OverrideBlank(comp("DateAdded")).Length > 0 Then
            obj.Add("dateAdded", comp("DateAdded"))

        Else
            obj.Add("dateAdded", "")
        End If
        If u.OverrideBlank(comp("DateUpdated")).Length > 0 Then
            obj.Add("dateUpdated", comp("DateUpdated"))

        Else
            obj.Add("dateUpdated", "")
        End If

        obj.Add("createdByName", u.OverrideBlank(comp("CreatedByName")))
        obj.Add("accountManagerName", u.OverrideBlank(comp("AccountManagerName")))
        obj.Add("companyName", u.OverrideBlank(comp("CompanyName")))
        obj.Add("vendor", u.OverrideBlank(comp("Vendor")))
        obj.Add("companyTypeName", u.OverrideBlank(u.OverrideBlank(comp("CompanyTypeName"))))
        obj.Add("contactCount", u.OverrideBlank(comp("ContactCount")))

        '===============additional data including custom fields==========
        obj.Add("createdBy", Encrypt(comp("CreatedBy")))
        obj.Add("clientId", u.OverrideBlank(comp("CustomerID")))
        obj.Add("modifiedBy", Encrypt(comp("ModifiedBy")))
        obj.Add("active", u.OverrideBlank(comp("Active")))
        obj.Add("webSite", u.OverrideBlank(comp("WebSite")))
        obj.Add("contactOwnerKey", Encrypt(comp("ContactOwnerKey")))
        obj.Add("billableClient", u.OverrideBlank(comp("BillableClient")))
        obj.Add("fax", u.OverrideBlank(comp("Fax")))
        obj.Add("phone", u.OverrideBlank(comp("Phone")))
        obj.Add("modifiedByName", u.OverrideBlank(comp("ModifiedByName")))
        obj.Add("comments", u.OverrideBlank(comp("Comments")))
        obj.Add("projectManager", u.OverrideBlank(comp("ProjectManagerName")))
        ' companyOwner and contactOwnerName are filled from the same ContactOwnerName column.
        obj.Add("companyOwner", u.OverrideBlank(comp("ContactOwnerName")))
        obj.Add("folderName", u.OverrideBlank(comp("FolderName")))

        '================add custom fields=======================

        If Not comp("CF") Is Nothing Then
            ' The raw custom-field structure is returned as-is, and each qualified field is also
            ' copied to a top-level property below.
            obj.Add("CF", comp("CF"))

            'for the native api call (same as the edit company screen+not the grid), fieldDesccription is equal to the DB column name. So we'll reuse that for now
            'fieldDescription is not the best name for the column at the DB, so we don't want to present that to the API/user. This is why we do it here
            'Additionally, this allows us to indicate whether the field is custom or native

            For Each cf In comp("CF")("fields")
                ' Fields without a QualifiedFieldName are skipped. A value is looked up in
                ' CF("values") under "f" plus the field's definition key, e.g. FieldDefKey 17
                ' reads values("f17").
                If (u.OverrideBlank(cf("QualifiedFieldName"))).Length > 0 Then
                    obj.Add(cf("QualifiedFieldName"), u.OverrideBlank(comp("CF")("values")("f" & cf("FieldDefKey"))))
                End If
            Next

        End If
        '=========================================================

        If u.OverrideBlank(comp("addresses")).Length > 0 Then
            ' Addresses already attached to the record, as in the single-company mode, are copied
            ' only when non-blank.
            obj.Add("addresses", comp("addresses"))
        End If

        ' Address lists from the list modes are sent as an array, and only when they hold at least
        ' one entry.
        If addr IsNot Nothing Then
            If addr.Count > 0 Then
                obj.Add("addresses", addr.ToArray)
            End If

        End If
        ' Contacts appear only when a table is passed, which happens only in the single-company,
        ' non-isZap path.
        If Not IsNothing(contactsTable) Then
            obj.Add("contacts", getArrayListFromDataTable(contactsTable, Nothing, Nothing))
        End If

        Return obj
    End Function
    ''' <summary>
    ''' Creates companies, or updates them when an item sets updateExisting, by sending each mapped
    ''' item through the EDI company import; the same 1 to 100 batch limit applies.
    ''' </summary>
    Overrides Sub postHandler()
        Dim eObj As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Companies, companyKey, userKey)

        Dim obj As New Fluorine.ASObject
        Dim objData As New Fluorine.ASObject
        Dim responseObj As New Fluorine.ASObject
        Dim doUpdate As Boolean = False

        If parms("array").Length > 100 Then
            responseObj.Clear()
            responseObj.Add("error", responseErrors(-900, "company"))
            appendError(responseObj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        If parms("array").Length = 0 Then
            responseObj.Clear()
            responseObj.Add("error", responseErrors(-901, "company"))
            appendError(responseObj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        For Each dataObj In parms("array")
            ' Fresh objects are created for each item, so no response or request fields are shared
            ' between items.
            responseObj = New Fluorine.ASObject
            objData = New Fluorine.ASObject
            obj = New Fluorine.ASObject
            ' AddCompany=1 marks the import row as an add; putHandler leaves this flag out.
            obj.Add("AddCompany", 1)
            obj.Add("UserKey", userKey)
            addCompanyFields(obj, dataObj)

            ' updateExisting is optional per item and falls back to False, so by default each item
            ' is treated as a new company.
            doUpdate = u.OverrideBlank(dataObj("updateExisting"), False, "")

            ' ProcessData returns an ASObject whose "errors" key signals failure and whose
            ' "CompanyKey" key carries the resulting company key.
            objData = eObj.ProcessData(obj, doUpdate)
            If objData.ContainsKey("CompanyKey") Then
                ' The key is added under "CompanyKey" whenever ProcessData returned one, even if
                ' errors are also present; putHandler uses "companyKey" instead.
                responseObj.Add("CompanyKey", Encrypt(objData("CompanyKey")))

            End If

            ' Both branches echo the submitted item under "data" so the caller can match each
            ' result to its input.
            If objData.ContainsKey("errors") Then
                responseObj.Add("error", responseErrors(objData, "company", StatusCodes.BAD_REQUEST))
                responseObj.Add("data", dataObj)
                appendError(responseObj)
            Else
                responseObj.Add("data", dataObj)
                appendSuccess(responseObj)

            End If
        Next dataObj
    End Sub

    ''' <summary>
    ''' Updates companies through the same import path as postHandler, but always with the update
    ''' flag set to True and without AddCompany.
    ''' </summary>
    Overrides Sub putHandler()
        Dim eObj As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Companies, companyKey, userKey)

        Dim obj As New Fluorine.ASObject
        Dim objData As New Fluorine.ASObject
        Dim responseObj As New Fluorine.ASObject
        Dim entityKey As Long = 0
        If parms("array").Length > 100 Then
            responseObj.Clear()
            responseObj.Add("error", responseErrors(-900, "company"))
            appendError(responseObj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        If parms("array").Length = 0 Then
            responseObj.Clear()
            responseObj.Add("error", responseErrors(-901, "company"))
            appendError(responseObj)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        For Each dataObj In parms("array")

            responseObj = New Fluorine.ASObject
            objData = New Fluorine.ASObject
            obj = New Fluorine.ASObject
            obj.Add("UserKey", userKey)
            ' The same field mapping as postHandler, so the same API field names are accepted for
            ' updates.
            addCompanyFields(obj, dataObj)
            '=========special========================'
            objData = eObj.ProcessData(obj, True)


            '================
            If objData.ContainsKey("errors") Then
                ' gridKey is a base-class value, so when several items fail, the last failing item
                ' that has a gridKey decides it.
                If u.OverrideBlank(dataObj("gridKey")).Length > 0 Then
                    gridKey = dataObj("gridKey")
                End If
                responseObj.Add("error", responseErrors(objData, "company", StatusCodes.BAD_REQUEST))
                responseObj.Add("data", dataObj)
                appendError(responseObj)
            Else
                ' A key of 0 or less is treated as no key, and then the response carries no
                ' companyKey.
                entityKey = objData("CompanyKey")
                If entityKey > 0 Then
                    responseObj.Add("companyKey", Encrypt(entityKey))
                End If

                responseObj.Add("data", dataObj)
                appendSuccess(responseObj)

            End If

        Next dataObj
    End Sub
    ''' <summary>
    ''' Copies client fields into the import row under internal column names. Many columns appear
    ''' twice, filled from a name-style field and a key-style field; the fourth argument is True
    ''' exactly for the source names that end in "Key".
    ''' </summary>
    Private Sub addCompanyFields(dest As Fluorine.ASObject, src As Fluorine.ASObject)
        ' Every row is tagged with the handler's isImport value before any field is mapped.
        dest("isImport") = isImport
        addField(dest, src, "CompanyKey", "companyKey", True, Nothing)
        addField(dest, src, "CompanyName", "companyName", False, Nothing)
        addField(dest, src, "SourceKey", "sourceKey", True, Nothing)
        addField(dest, src, "SourceKey", "companySource", False, Nothing)
        addField(dest, src, "CompanyTypeKey", "companyType", False, Nothing)
        addField(dest, src, "CompanyTypeKey", "companyTypeKey", True, Nothing)
        addField(dest, src, "PrimaryContact", "primaryContact", False, Nothing)
        addField(dest, src, "Phone", "phone", False, Nothing)
        addField(dest, src, "Fax", "fax", False, Nothing)
        addField(dest, src, "WebSite", "website", False, Nothing)
        addField(dest, src, "Active", "active", False, Nothing)
        addField(dest, src, "CMFolderKey", "folderName", False, Nothing)
        addField(dest, src, "CMFolderKey", "folderKey", True, Nothing)
        addField(dest, src, "ContactOwnerKey", "companyOwner", False, Nothing)
        addField(dest, src, "ContactOwnerKey", "contactOwnerKey", True, Nothing)
        addField(dest, src, "AccountManagerKey", "accountManager", False, Nothing)
        addField(dest, src, "AccountManagerKey", "accountManagerKey", True, Nothing)
        addField(dest, src, "ProjectManagerKey", "projectManager", False, Nothing)
        addField(dest, src, "ProjectManagerKey", "projectManagerKey", True, Nothing)
        addField(dest, src, "SalesPersonKey", "salesPerson", False, Nothing)
        addField(dest, src, "SalesPersonKey", "salesPersonKey", True, Nothing)
        addField(dest, src, "Comments", "comments", False, Nothing)
        addField(dest, src, "CompanyAddressName", "addressName", False, Nothing)
        addField(dest, src, "CompanyAddress1", "address1", False, Nothing)
        addField(dest, src, "CompanyAddress2", "address2", False, Nothing)
        addField(dest, src, "CompanyAddress3", "address3", False, Nothing)
        addField(dest, src, "CompanyCity", "city", False, Nothing)
        addField(dest, src, "CompanyState", "state", False, Nothing)
        addField(dest, src, "CompanyPostalCode", "postalCode", False, Nothing)
        addField(dest, src, "CompanyCountry", "country", False, Nothing)
        addField(dest, src, "DateConverted", "dateConverted", False, Nothing)
        addField(dest, src, "GLCompanies", "glCompanies", False, Nothing)
        addField(dest, src, "BillableClient", "billableClient", False, Nothing)
        addField(dest, src, "CustomerID", "customerID", False, Nothing)
        addField(dest, src, "Overhead", "overhead", False, Nothing)
        addField(dest, src, "ParentCompany", "parentCompany", False, Nothing)
        addField(dest, src, "ParentCompanyKey", "parentCompanyName", False, Nothing)
        addField(dest, src, "ParentCompanyKey", "parentCompanyKey", True, Nothing)
        addField(dest, src, "ClientDownloaded", "clientDownloaded", False, Nothing)
        addField(dest, src, "Divisions", "divisions", False, Nothing)
        addField(dest, src, "Products", "products", False, Nothing)
        addField(dest, src, "NextProjectNum", "nextProjectNum", False, Nothing)
        addField(dest, src, "NextCampaignNum", "nextCampaignNum", False, Nothing)
        addField(dest, src, "SalesTaxKey", "salesTaxID", False, Nothing)
        addField(dest, src, "SalesTaxKey", "salesTaxKey", True, Nothing)
        addField(dest, src, "SalesTax2Key", "salesTax2ID", False, Nothing)
        addField(dest, src, "SalesTax2Key", "salesTax2Key", True, Nothing)
        addField(dest, src, "DefaultSalesAccountKey", "defaultSalesAccount", False, Nothing)
        addField(dest, src, "DefaultSalesAccountKey", "defaultSalesAccountKey", True, Nothing)
        addField(dest, src, "InvoiceTemplateKey", "invoiceTemplate", False, Nothing)
        addField(dest, src, "InvoiceTemplateKey", "invoiceTemplateKey", True, Nothing)
        addField(dest, src, "LayoutKey", "layout", False, Nothing)
        addField(dest, src, "LayoutKey", "layoutKey", True, Nothing)
        addField(dest, src, "DefaultBillingMethod", "defaultBillingMethod", False, Nothing)
        addField(dest, src, "DefaultExpensesNotIncluded", "defaultExpensesNotIncluded", False, Nothing)
        addField(dest, src, "DefaultRetainerKey", "defaultRetainer", False, Nothing)
        addField(dest, src, "DefaultRetainerKey", "defaultRetainerKey", True, Nothing)
        addField(dest, src, "OneInvoicePer", "oneInvoicePer", False, Nothing)
        addField(dest, src, "DefaultARLineFormat", "defaultARLineFormat", False, Nothing)
        addField(dest, src, "DefaultFFLineFormat", "defaultFFLineFormat", False, Nothing)
        addField(dest, src, "PaymentTermsKey", "paymentTerms", False, Nothing)
        addField(dest, src, "PaymentTermsKey", "paymentTermsKey", True, Nothing)
        addField(dest, src, "EstimateTemplateKey", "estimateTemplate", False, Nothing)
        addField(dest, src, "EstimateTemplateKey", "estimateTemplateKey", True, Nothing)
        addField(dest, src, "PrimaryContactFirstName", "primaryContactFirstName", False, Nothing)
        addField(dest, src, "PrimaryContactLastName", "primaryContactLastName", False, Nothing)
        addField(dest, src, "PrimaryContactEmail", "primaryContactEmail", False, Nothing)
        addField(dest, src, "CardHolderName", "cardHolderName", False, Nothing)
        addField(dest, src, "CCNumber", "cCNumber", False, Nothing)
        addField(dest, src, "ExpMonth", "expMonth", False, Nothing)
        addField(dest, src, "ExpYear", "expYear", False, Nothing)
        addField(dest, src, "CVV", "cVV", False, Nothing)
        addField(dest, src, "GLCompanyKey", "gLCompany", False, Nothing)
        addField(dest, src, "GLCompanyKey", "gLCompanyKey", True, Nothing)
        addField(dest, src, "DefaultTeamKey", "defaultTeam", False, Nothing)
        addField(dest, src, "DefaultTeamKey", "defaultTeamKey", True, Nothing)
        addField(dest, src, "GetRateFrom", "getRateFrom", False, Nothing)
        addField(dest, src, "HourlyRate", "hourlyRate", False, Nothing)
        addField(dest, src, "TimeRateSheetKey", "timeRateSheet", False, Nothing)
        addField(dest, src, "TimeRateSheetKey", "timeRateSheetKey", True, Nothing)
        addField(dest, src, "GetMarkupFrom", "getMarkupFrom", False, Nothing)
        addField(dest, src, "ItemMarkup", "itemMarkup", False, Nothing)
        addField(dest, src, "IOCommission", "iOCommission", False, Nothing)
        addField(dest, src, "BCCommission", "bCCommission", False, Nothing)
        addField(dest, src, "ItemRateSheetKey", "itemRateSheet", False, Nothing)
        addField(dest, src, "ItemRateSheetKey", "itemRateSheetKey", True, Nothing)
        addField(dest, src, "IOBillAt", "iOBillAt", False, Nothing)
        addField(dest, src, "BCBillAt", "bCBillAt", False, Nothing)
        addField(dest, src, "OfficeKey", "office", False, Nothing)
        addField(dest, src, "OfficeKey", "officeKey", True, Nothing)
        addField(dest, src, "LockLaborRate", "lockLaborRate", False, Nothing)
        addField(dest, src, "LockMarkupFrom", "lockMarkupFrom", False, Nothing)
        addField(dest, src, "Vendor", "vendor", False, Nothing)
        addField(dest, src, "VendorID", "vendorID", False, Nothing)
        addField(dest, src, "OverheadVendor", "", False, Nothing)
        addField(dest, src, "OnHold", "onHold", False, Nothing)
        addField(dest, src, "VendorDownloaded", "", False, Nothing)
        addField(dest, src, "TermsPercent", "termsPercent", False, Nothing)
        addField(dest, src, "TermsDays", "termsDays", False, Nothing)
        addField(dest, src, "TermsNet", "termsNet", False, Nothing)
        addField(dest, src, "DefaultExpenseAccountKey", "defaultExpenseAccount", False, Nothing)
        addField(dest, src, "DefaultExpenseAccountKey", "defaultExpenseAccountKey", True, Nothing)
        addField(dest, src, "DefaultAPAccountKey", "defaultAPAccount", False, Nothing)
        addField(dest, src, "DefaultAPAccountKey", "defaultAPAccountKey", True, Nothing)
        addField(dest, src, "VendorSalesTaxKey", "vendorSalesTax", False, Nothing)
        addField(dest, src, "VendorSalesTaxKey", "vendorSalesTaxKey", True, Nothing)
        addField(dest, src, "VendorSalesTax2Key", "vendorSalesTax2", False, Nothing)
        addField(dest, src, "VendorSalesTax2Key", "vendorSalesTax2Key", True, Nothing)
        addField(dest, src, "Type1099", "type1099", False, Nothing)
        addField(dest, src, "Box1099", "box1099", False, Nothing)
        addField(dest, src, "FATCAFilingRequirement", "fATCAFilingRequirement", False, Nothing)
        addField(dest, src, "DBA", "dBA", False, Nothing)
        addField(dest, src, "UseDBAForPayment", "useDBAForPayment", False, Nothing)
        addField(dest, src, "OnePaymentPerVoucher", "onePaymentPerVoucher", False, Nothing)
        addField(dest, src, "EINNumber", "eINNumber", False, Nothing)
        addField(dest, src, "DefaultMemo", "defaultMemo", False, Nothing)
        addField(dest, src, "PaymentAddressKey", "paymentAddress", False, Nothing)
        addField(dest, src, "PaymentAddressKey", "paymentAddressKey", True, Nothing)
        addField(dest, src, "CCAccepted", "cCAccepted", False, Nothing)
        addField(dest, src, "BankAccountNumber", "bankAccountNumber", False, Nothing)
        addField(dest, src, "BankRoutingNumber", "bankRoutingNumber", False, Nothing)
        addField(dest, src, "BankAccountName", "bankAccountName", False, Nothing)
        addField(dest, src, "TitleRateSheetKey", "titleRateSheet", False, Nothing)
        addField(dest, src, "TitleRateSheetKey", "titleRateSheetKey", True, Nothing)
        ' Custom fields are added last, read from the client's "CF" entry and written with the
        ' "CF_General_" prefix for the Company entity.
        addCustomFields("Company", "CF_General_", dest, src, "CF", "CustomFieldKey", 0)
    End Sub

End Class
End Namespace
