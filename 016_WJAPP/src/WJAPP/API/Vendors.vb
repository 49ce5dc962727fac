' Serves the vendor endpoints by mapping HTTP verbs onto company-module calls and the companies
' importer. Reads go through getHandler, which either runs a search or loads one company by its
' encrypted key; both paths pass every record through generateCompanyResponse, so the client gets
' one camelCase shape either way. Writes go through postHandler and putHandler, which cap a batch
' at 100 items, copy each item into an import record with addVendorFields, and report success or
' error per item. Deletes are refused unless the AllowAPIDeletes setting is on. Results are not
' returned; they build up in the data and errors collections and through appendSuccess and
' appendError.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    ''' <summary>
    ''' The handler that runs is chosen by HTTP verb. Every backend request the class builds is
    ''' scoped by the companyKey and userKey pair, and getHandler also reads the path stored here.
    ''' </summary>
    Public Class Vendors : Inherits APIBase

#Region "Constructors"
        ''' <summary>
        ''' The path is kept so that getHandler can pick its branch from the last path segment.
        ''' </summary>
        Sub New(ByVal path As String)
            Me.path = path
        End Sub
#End Region

        Public Overrides Sub deleteHandler()
            ' Deletes stay disabled unless AllowAPIDeletes converts to True. False is the fallback
            ' passed to the conversion, so a setting that is absent or can't be read leaves
            ' deletes off.
            Dim allowDeleteVal As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
            If (Not allowDeleteVal) Then
                responseInvalid()
            Else
                Dim Company As New WJAPP.Modules.CM.Company()
                Dim rrData As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                Dim response As New ASObject
                Try
                    ' Three cases record the same -504 code: no query string at all, no
                    ' companyKey, or an empty companyKey. The caller can't tell these apart.
                    If (request.QueryString.HasKeys()) Then
                        If (request.QueryString("companyKey") IsNot Nothing) Then
                            If (request.QueryString("companyKey").Length > 0) Then
                                ' response and rrData are new objects here, so these Clear calls
                                ' only keep the request free of earlier parameters.
                                response.Clear()
                                rrData.clearParams()
                                ' Keys reach the client only after Encrypt, so the incoming key is
                                ' passed through Decrypt before deleteCompany receives it as
                                ' deletedCompanyKey.
                                rrData.addParam("deletedCompanyKey", Decrypt(request.QueryString("companyKey")))
                                Company.deleteCompany(rrData)
                                ' The success message is added only when deleteCompany returns
                                ' without throwing.
                                response.Add("message", "Vendor Deleted.")
                                appendSuccess(response)
                            Else
                                errors.Add("-504")
                            End If
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Catch ex As Exception
                    ' A failure in Decrypt or in the delete is reported with its exception message
                    ' and does not propagate to the caller.
                    appendError("Unknown error: " & ex.Message)
                Finally
                End Try
            End If
        End Sub
        Public Overrides Sub getHandler()
            Dim companyID As Long = 0
            Dim Company As New WJAPP.Modules.CM.Company(True)
            Dim rrData As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            ' Only the last path segment decides the branch. For example, "api/vendors/Search"
            ' gives "search" and runs the search. "api/vendors" gives "vendors", and
            ' "api/vendors/search/" gives an empty segment, so both fall to the single-company
            ' lookup.
            Dim uriParts As Array = u.OverrideBlank(path).Split("/")
            Select Case uriParts(uriParts.Length - 1).ToLower()
                Case "search"
                    ' The search branch has no Try block, so exceptions from getList or the table
                    ' handling go straight to the caller. When the query string has no keys,
                    ' nothing is added to data and no error is recorded.
                    If (request.QueryString.HasKeys()) Then
                        rrData.clearParams()
                        rrData.addParam("searchText", u.OverrideBlank(request.QueryString("text")))
                        ' getSearch is always 1 on this path. getFavorites and getRecents default
                        ' to 0 when the query omits them, and the search text and dateUpdated
                        ' filters are passed through as given.
                        rrData.addParam("getSearch", 1)
                        rrData.addParam("getFavorites", u.OverrideBlank(request.QueryString("getFavorites"), 0))
                        rrData.addParam("getRecents", u.OverrideBlank(request.QueryString("getRecents"), 0))
                        rrData.addParam("dateUpdated", u.OverrideBlank(request.QueryString("dateUpdated")))
                        Dim responseList As ASObject = Company.getList(rrData)
                        ' getList returns two tables under "data": searchResults holds one row per
                        ' company, and addresses holds the address rows for all of those companies
                        ' together.
                        Dim dtTable As DataTable = DirectCast(responseList("data")("searchResults"), DataTable)
                        Dim dtAddressTable As DataTable = DirectCast(responseList("data")("addresses"), DataTable)
                        Dim vendors As ArrayList = New ArrayList
                        For Each row In dtTable.Rows
                            Dim addresses As New ArrayList
                            ' The address table is shared by all results, so each company's rows
                            ' are found by matching CompanyKey. A company with no matching rows
                            ' gets an empty list, which generateCompanyResponse then skips.
                            Dim addressRows() As DataRow = dtAddressTable.Select("CompanyKey=" & row("CompanyKey"))
                            For rowIDX As Integer = 0 To addressRows.Length - 1
                                Dim tmporder As New ASObject
                                Dim tmpAddress As New ASObject
                                ' The address key is encrypted like every other key sent out. The
                                ' remaining address columns become camelCase fields.
                                tmpAddress.Add("addressKey", Encrypt(addressRows(rowIDX)("AddressKey")))
                                tmpAddress.Add("addressName", u.OverrideBlank(addressRows(rowIDX)("AddressName")))
                                tmpAddress.Add("address1", u.OverrideBlank(addressRows(rowIDX)("Address1")))
                                tmpAddress.Add("address2", u.OverrideBlank(addressRows(rowIDX)("Address2")))
                                tmpAddress.Add("address3", u.OverrideBlank(addressRows(rowIDX)("Address3")))
                                tmpAddress.Add("city", u.OverrideBlank(addressRows(rowIDX)("City")))
                                tmpAddress.Add("state", u.OverrideBlank(addressRows(rowIDX)("State")))
                                tmpAddress.Add("postalcode", u.OverrideBlank(addressRows(rowIDX)("PostalCode")))
                                tmpAddress.Add("country", u.OverrideBlank(addressRows(rowIDX)("Country")))
                                ' Each address is wrapped in its own object under the "address"
                                ' key, so the client receives a list of {address: {...}} entries,
                                ' not bare address objects.
                                tmporder.Add("address", tmpAddress)
                                addresses.Add(tmporder)
                            Next
                            ' The row is converted to an ASObject so that search results and
                            ' single lookups both go through generateCompanyResponse.
                            vendors.Add(generateCompanyResponse(u.getASObjectFromDataRow(row), addresses))
                        Next
                        ' Search always sends "company" as a list, even when it holds a single
                        ' match.
                        data.Add("company", vendors)
                    End If
                Case Else
                    Try
                        If (request.QueryString.HasKeys()) Then
                            If (request.QueryString("companyKey") IsNot Nothing) Then
                                If (request.QueryString("companyKey").Length > 0) Then
                                    ' The decrypted key is stored in a Long. A value that can't
                                    ' convert throws here, and the Catch below reports it as an
                                    ' unknown error.
                                    companyID = Decrypt(request.QueryString("companyKey"))
                                    rrData.clearParams()
                                    rrData.addParam("companyKey", companyID)
                                    Dim companyResponse As ASObject = Company.getCompany(rrData)
                                    Dim companyData As ASObject = companyResponse("data")("company")
                                    Dim glAccess As ArrayList
                                    Dim addresses As ArrayList
                                    ' This column list (entitykey, ownercompanykey, companykey) is
                                    ' given to getArrayListFromDataTable along with the address
                                    ' table. The call that builds glAccess gets no such list.
                                    Dim addressCols = New ArrayList
                                    addressCols.Add("entitykey")
                                    addressCols.Add("ownercompanykey")
                                    addressCols.Add("companykey")


                                    ' glAccess is attached only when getCompany returned a
                                    ' tGLCompanyAccess table. generateCompanyResponse copies it
                                    ' out as glCompanies only when it is present.
                                    If (Not companyResponse("data")("tGLCompanyAccess") Is Nothing) Then
                                        glAccess = getArrayListFromDataTable(companyResponse("data")("tGLCompanyAccess"))
                                        companyData.Add("glAccess", glAccess)
                                    End If


                                    addresses = getArrayListFromDataTable(companyResponse("data")("addressListCompany"), addressCols)
                                    ' The addresses are stored on companyData itself, where
                                    ' generateCompanyResponse picks them up through its
                                    ' comp("addresses") check, not through its addr parameter.
                                    companyData.Add("addresses", addresses)
                                    ' When isZap is 1, the single company is wrapped in a
                                    ' one-element list, giving it the same shape as a search
                                    ' result. Any other value, or no value, sends a bare object.
                                    If (u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1) Then
                                        Dim tempArray As New ArrayList
                                        tempArray.Add(generateCompanyResponse(companyData))
                                        data.Add("company", tempArray)
                                    Else
                                        data.Add("company", generateCompanyResponse(companyData))
                                    End If
                                Else
                                    errors.Add("-504")
                                End If
                            Else
                                errors.Add("-504")
                            End If
                        Else
                            errors.Add("-504")
                        End If
                    Catch ex As Exception
                        ' Errors in decryption, lookup or response building are caught here and
                        ' reported with the exception message. Anything already added to data
                        ' before the failure stays there.
                        appendError("Unknown error: " & ex.Message)
                    Finally
                    End Try
            End Select
        End Sub
        ''' <summary>
        ''' Builds the outbound company object from either a DataRow-derived record or getCompany's
        ''' company object, renaming PascalCase columns to camelCase keys. addr is given only by the
        ''' search path, and when it is non-empty it replaces the "addresses" value that comes from
        ''' comp.
        ''' </summary>
        Private Function generateCompanyResponse(ByVal comp As ASObject,
                                                 Optional ByVal addr As ArrayList = Nothing) As ASObject
            Dim company As New ASObject
            ' Every key field (company, account manager, creator, modifier, contact owner) goes
            ' out through Encrypt, matching the Decrypt applied to incoming keys.
            company.Add("companyKey", Encrypt(comp("CompanyKey")))
            company.Add("accountManagerKey", Encrypt(comp("AccountManagerKey")))
            company.Add("contactOwnerName", u.OverrideBlank(comp("ContactOwnerName")))
            ' Each date keeps its original value when present; otherwise an empty string is sent
            ' in its place.
            If u.OverrideBlank(comp("DateAdded")).Length > 0 Then
                company.Add("dateAdded", comp("DateAdded"))
            Else
                company.Add("dateAdded", "")
            End If
            If u.OverrideBlank(comp("DateUpdated")).Length > 0 Then
                company.Add("dateUpdated", comp("DateUpdated"))
            Else
                company.Add("dateUpdated", "")
            End If

            company.Add("createdByName", u.OverrideBlank(comp("CreatedByName")))
            company.Add("accountManagerName", u.OverrideBlank(comp("AccountManagerName")))
            company.Add("ccAccountName", u.OverrideBlank(comp("CCAccountName")))
            company.Add("ccAccountNumber", u.OverrideBlank(comp("CCAccountNumber")))
            company.Add("ccPayeeName", u.OverrideBlank(comp("CCPayeeName")))
            company.Add("comments", u.OverrideBlank(comp("Comments")))
            company.Add("companyName", u.OverrideBlank(comp("CompanyName")))
            company.Add("currencyID", u.OverrideBlank(comp("CurrencyID")))
            company.Add("emailCCToAddress", u.OverrideBlank(comp("EmailCCToAddress")))
            company.Add("emailACHToAddress", u.OverrideBlank(comp("EmailACHToAddress")))
            company.Add("companyTypeName", u.OverrideBlank(u.OverrideBlank(comp("CompanyTypeName"))))
            company.Add("contactCount", u.OverrideBlank(comp("ContactCount")))
            company.Add("createdBy", Encrypt(comp("CreatedBy")))
            ' Some output names differ from their source columns. clientId comes from CustomerID,
            ' companyOwner repeats ContactOwnerName, and einNumber is read from EINNumberHidden.
            company.Add("clientId", u.OverrideBlank(comp("CustomerID")))
            company.Add("modifiedBy", Encrypt(comp("ModifiedBy")))
            company.Add("active", u.OverrideBlank(comp("Active")))
            company.Add("webSite", u.OverrideBlank(comp("WebSite")))
            company.Add("contactOwnerKey", Encrypt(comp("ContactOwnerKey")))
            company.Add("fax", u.OverrideBlank(comp("Fax")))
            company.Add("phone", u.OverrideBlank(comp("Phone")))
            company.Add("modifiedByName", u.OverrideBlank(comp("ModifiedByName")))
            company.Add("vCardAccepted", u.OverrideBlank(comp("VCardAccepted")))
            company.Add("vendor", u.OverrideBlank(comp("Vendor")))
            company.Add("vendorID", u.OverrideBlank(comp("VendorID")))
            company.Add("achEnabled", u.OverrideBlank(comp("ACHEnabled")))
            company.Add("bankAccountNumber", u.OverrideBlank(comp("BankAccountNumber")))
            company.Add("bankRoutingNumber", u.OverrideBlank(comp("BankRoutingNumber")))
            company.Add("bankAccountName", u.OverrideBlank(comp("BankAccountName")))
            company.Add("bankAccountType", u.OverrideBlank(comp("BankAccountType")))
            company.Add("box1099", u.OverrideBlank(comp("Box1099")))
            company.Add("box1099Description", u.OverrideBlank(comp("Box1099Description")))
            company.Add("companyOwner", u.OverrideBlank(comp("ContactOwnerName")))
            company.Add("folderName", u.OverrideBlank(comp("FolderName")))
            company.Add("overheadVendor", u.OverrideBlank(comp("OverheadVendor")))
            company.Add("type1099", u.OverrideBlank(comp("Type1099")))
            company.Add("type1099Description", u.OverrideBlank(comp("Type1099Description")))
            company.Add("vendorDownloaded", u.OverrideBlank(comp("VendorDownloaded")))
            company.Add("termsDays", u.OverrideBlank(comp("TermsDays")))
            company.Add("termsNet", u.OverrideBlank(comp("TermsNet")))
            company.Add("termsPercent", u.OverrideBlank(comp("TermsPercent")))
            company.Add("einNumber", u.OverrideBlank(comp("EINNumberHidden")))

            ' Custom fields are copied twice. The whole CF object goes out as-is, and each
            ' definition that has a QualifiedFieldName also becomes a top-level key. Its value is
            ' looked up in CF's values under "f" plus the FieldDefKey; for example, FieldDefKey 12
            ' reads values("f12").
            If (Not comp("CF") Is Nothing) Then
                company.Add("CF", comp("CF"))
                For Each field In comp("CF")("fields")
                    If (u.OverrideBlank(field("QualifiedFieldName")).Length > 0) Then
                        company.Add(field("QualifiedFieldName"), u.OverrideBlank(comp("CF")("values")("f" & field("FieldDefKey"))))
                    End If
                Next
            End If

            ' Addresses and GL access are added only when they are present and non-blank, so a
            ' company with neither has no addresses or glCompanies key at all.
            If (u.OverrideBlank(comp("addresses")).Length > 0) Then company.Add("addresses", comp("addresses"))
            If (Not addr Is Nothing AndAlso addr.Count > 0) Then company.Add("addresses", addr.ToArray)
            If (u.OverrideBlank(comp("glAccess")).Length > 0) Then company.Add("glCompanies", comp("glAccess"))
            Return company
        End Function
        ''' <summary>
        ''' Creates vendors in a batch. Each item in parms("array") is imported independently, so
        ''' one failed item does not stop the others, and every item produces its own success or
        ''' error entry.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim EDI As New Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
            Dim response As New ASObject
            Dim source As New ASObject
            Dim result As New ASObject
            ' A batch of 101 items is rejected whole with -900 and TOO_MANY_REQUESTS, while
            ' exactly 100 is processed. An empty array gets -901 with BAD_REQUEST.
            If (parms("array").Length > 100) Then
                result.Clear()
                result.Add("error", responseErrors(-900, "company"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf (parms("array").Length = 0) Then
                result.Clear()
                result.Add("error", responseErrors(-901, "company"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")
                    ' result, source and response are rebuilt for each item so that no keys carry
                    ' over from the previous item's entry.
                    result = New ASObject
                    source = New ASObject
                    response = New ASObject
                    addVendorFields(response, item)
                    ' AddCompany together with ProcessData's False argument is what separates
                    ' creation from putHandler's update. Vendor and ActiveVendor are forced to 1
                    ' whatever the client sent.
                    response.Add("AddCompany", 1)
                    response.Add("UserKey", userKey)
                    response.Add("Vendor", 1)
                    response.Add("ActiveVendor", 1)
                    source = EDI.ProcessData(response, False)
                    ' The new key is encrypted before being returned, so a client can use it
                    ' directly in later requests.
                    If (source.ContainsKey("CompanyKey")) Then result.Add("CompanyKey", Encrypt(source("CompanyKey")))
                    If (source.ContainsKey("errors")) Then
                        ' gridKey is assigned before the error is built. It is not reset between
                        ' items, so an item without its own gridKey leaves the previous item's
                        ' value in place.
                        If (u.OverrideBlank(item("gridKey")).Length > 0) Then
                            gridKey = item("gridKey")
                        End If
                        result.Add("error", responseErrors(source, "company", APIBase.StatusCodes.BAD_REQUEST))
                        appendError(result)
                    Else
                        ' On success, the client's own item is echoed back under data, not the
                        ' stored record.
                        result.Add("data", item)
                        appendSuccess(result)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Updates vendors with the same batch limits and the same per-item reporting as
        ''' postHandler. It differs in three ways: AddCompany is not set, ProcessData gets True, and
        ''' the key comes back as vendorKey, not CompanyKey.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim EDI As New Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
            Dim response As New ASObject
            Dim source As New ASObject
            Dim result As New ASObject
            If (parms("array").Length > 100) Then
                result.Clear()
                result.Add("error", responseErrors(-900, "company"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf (parms("array").Length = 0) Then
                result.Clear()
                result.Add("error", responseErrors(-901, "company"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")
                    result = New ASObject
                    source = New ASObject
                    response = New ASObject
                    addVendorFields(response, item)
                    response.Add("UserKey", userKey)
                    response.Add("Vendor", 1)
                    response.Add("ActiveVendor", 1)
                    source = EDI.ProcessData(response, True)
                    ' The key is returned under vendorKey here, whereas postHandler returns it
                    ' under CompanyKey.
                    If (source.ContainsKey("CompanyKey")) Then result.Add("vendorKey", Encrypt(source("CompanyKey")))
                    If (source.ContainsKey("errors")) Then
                        If (u.OverrideBlank(item("gridKey")).Length > 0) Then
                            gridKey = item("gridKey")
                        End If
                        result.Add("error", responseErrors(source, "company", APIBase.StatusCodes.BAD_REQUEST))
                        appendError(result)
                    Else
                        result.Add("data", item)
                        appendSuccess(result)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies client fields from src into the PascalCase names the companies importer reads
        ''' from dest, always passing through addField. Several importer names are fed by two client
        ''' names, such as CompanyKey from companyKey and vendorKey, or CMFolderKey from folderName
        ''' and folderKey. In each such pair, the key-style name is the one passed with True.
        ''' </summary>
        Private Sub addVendorFields(ByVal dest As ASObject, ByVal src As ASObject)
            ' isImport is written first and directly, not through addField, so it is set on every
            ' record whatever the client sent.
            dest("isImport") = isImport
            addField(dest, src, "CompanyKey", "companyKey", True)
            addField(dest, src, "CompanyKey", "vendorKey", True)
            addField(dest, src, "CompanyName", "companyName")
            addField(dest, src, "ContactOwnerKey", "companyOwner")
            addField(dest, src, "Phone", "phone")
            addField(dest, src, "Fax", "fax")
            addField(dest, src, "WebSite", "webSite")
            addField(dest, src, "Active", "active")
            addField(dest, src, "CMFolderKey", "folderName")
            addField(dest, src, "CMFolderKey", "folderKey", True)
            addField(dest, src, "Comments", "comments")
            addField(dest, src, "CompanyAddressName", "addressName")
            addField(dest, src, "CompanyAddress1", "address1")
            addField(dest, src, "CompanyAddress2", "address2")
            addField(dest, src, "CompanyAddress3", "address3")
            addField(dest, src, "CompanyCity", "city")
            addField(dest, src, "CompanyState", "state")
            addField(dest, src, "CompanyPostalCode", "postalCode")
            addField(dest, src, "CompanyCountry", "country")
            addField(dest, src, "DateConverted", "dateConverted")
            addField(dest, src, "GLCompanies", "glCompanies")
            addField(dest, src, "OfficeKey", "office")
            addField(dest, src, "OfficeKey", "officeKey", True)
            addField(dest, src, "VendorID", "vendorID")
            addField(dest, src, "ACHEnabled", "achEnabled")
            addField(dest, src, "OverheadVendor", "overheadVendor")
            addField(dest, src, "OnHold", "onHold")
            addField(dest, src, "VendorDownloaded", "vendorDownloaded")
            addField(dest, src, "TermsPercent", "termsPercent")
            addField(dest, src, "TermsDays", "termsDays")
            addField(dest, src, "TermsNet", "termsNet")
            addField(dest, src, "DefaultExpenseAccountKey", "defaultExpenseAccount")
            addField(dest, src, "DefaultExpenseAccountKey", "defaultExpenseAccountKey", True)
            addField(dest, src, "DefaultAPApproverKey", "defaultAPApprover")
            addField(dest, src, "DefaultAPApproverKey", "defaultAPApproverKey", True)
            addField(dest, src, "DefaultAPAccountKey", "defaultAPAccount")
            addField(dest, src, "DefaultAPAccountKey", "defaultAPAccountKey", True)
            addField(dest, src, "VendorSalesTaxKey", "vendorSalesTax")
            addField(dest, src, "VendorSalesTaxKey", "vendorSalesTaxKey", True)
            addField(dest, src, "VendorSalesTax2Key", "vendorSalesTax2")
            addField(dest, src, "VendorSalesTax2Key", "vendorSalesTax2Key", True)
            addField(dest, src, "DefaultMemo", "defaultMemo")
            addField(dest, src, "CurrencyID", "currencyID")
            addField(dest, src, "Type1099", "type1099")
            addField(dest, src, "Box1099", "box1099")
            addField(dest, src, "FATCAFilingRequirement", "fATCAFilingRequirement")
            addField(dest, src, "DBA", "dBA")
            addField(dest, src, "UseDBAForPayment", "useDBAForPayment")
            addField(dest, src, "OnePaymentPerVoucher", "onePaymentPerVoucher")
            addField(dest, src, "EINNumber", "eINNumber")
            addField(dest, src, "PaymentAddressKey", "paymentAddress")
            addField(dest, src, "PaymentAddressKey", "paymentAddressKey", True)
            addField(dest, src, "CCAccepted", "ccAccepted")
            addField(dest, src, "CCAccountKey", "ccAccountNumber")
            addField(dest, src, "EmailCCToAddress", "emailCCToAddress")
            addField(dest, src, "EmailACHToAddress", "emailACHToAddress")
            addField(dest, src, "CCPayeeName", "ccPayeeName")
            addField(dest, src, "VCardAccepted", "vCardAccepted")
            addField(dest, src, "BankAccountNumber", "bankAccountNumber")
            addField(dest, src, "BankRoutingNumber", "bankRoutingNumber")
            addField(dest, src, "BankAccountName", "bankAccountName")
            addField(dest, src, "BankAccountTypeKey", "bankAccountType")
            ' Custom fields are added last, under the "Company" group and the "CF_General_" name
            ' prefix, taken from the same src item.
            addCustomFields("Company", "CF_General_", dest, src)
        End Sub
    End Class
End Namespace
