' Validates and normalizes one imported company row through the shared Validation object, and
' builds the duplicate-search and detail queries used when merging companies. prepImport turns
' names and text in the row into keys and normalized flags. It fills defaults for the owner,
' billable and vendor flags, and the rate and markup sources, and it turns semicolon lists into
' child collections. validateData checks required fields, and those checks depend on flags that
' prepImport may set. findDups and getDetailRows each start with initRequest and read parms. Each
' then builds a SQL string limited to the owner company, the caller's folder keys and, for
' restricted users, the user's GL companies, and returns the table through setResponse.
Imports GALTEVIO.Framework
Imports GALTEVIO.Components.DAO.SQLServer
Imports System.Data.SqlClient.SqlDataReader
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports GALTEVIO.Components.Structures
Imports GALTEVIO.Components.Classes
Imports ABCUpload6

Namespace sales
    Partial Public Class Company
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Each field is checked in place on the validation object, and problems pile up as row
        ''' errors, so the result is True only when the row has none at the end. Order matters:
        ''' ContactOwnerKey must be settled before the folder check, Type1099 before Box1099, and
        ''' Vendor before VCardAccepted.
        ''' </summary>
        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport


            With validation
                Dim f As New Framework.Functions
                Dim GLCompanyKey As Long = 0

                Dim ContactOwnerKey As Long = 0
                Dim AccountManagerKey As Long = 0

                Dim preferenceCompany As DataRow

                Dim restrictogGLCompany As Boolean = False
                ' When the session restricts users to GL companies, the lookup also gets the user
                ' key, so the value is checked against that user's access and not only against the
                ' company's GL companies.
                restrictogGLCompany = .s.RestrictToGLCompany
                If restrictogGLCompany = True Then
                    .setEntityKey("GLCompanyKey", f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey), False)
                Else
                    .setEntityKey("GLCompanyKey", f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey")), False)
                End If
                ' GLCompanyKey is reused below as a scratch variable for the rate source, the
                ' markup source and each entry of the GL company list, so this value is not read
                ' again after the next assignment.
                GLCompanyKey = .getFieldValue("GLCompanyKey", 0)

                .validLength("CompanyName", 200)
                .validLength("PrimaryContact", 100)
                .setEntityKey("PrimaryContact", f.validUser(.companyKey, .getFieldValue("PrimaryContact"), UserType.Contact, -1, 0), False)
                .validLength("SourceKey", 200)
                .setEntityKey("SourceKey", f.validCompanySource(.companyKey, .getFieldValue("SourceKey")), False)
                .validLength("CompanyTypeKey", 50)
                .setEntityKey("CompanyTypeKey", f.validCompanyType(.companyKey, .getFieldValue("CompanyTypeKey")), False)
                .validLength("Phone", 50)
                .validLength("Fax", 50)
                .validLength("Website", 100)

                .validLength("Address1", 100)
                .validLength("Address2", 100)
                .validLength("Address3", 100)
                .validLength("City", 100)
                .validLength("State", 50)
                .validLength("PostalCode", 20)
                .validLength("Country", 50)

                .setEntityKey("AccountManagerKey", f.validUser(.companyKey, .getFieldValue("AccountManagerKey"), False, -1, 0), False)
                AccountManagerKey = .getFieldValue("AccountManagerKey", 0)
                .setEntityKey("ContactOwnerKey", f.validUser(.companyKey, .getFieldValue("ContactOwnerKey"), False, -1, 0), False)
                ContactOwnerKey = .getFieldValue("ContactOwnerKey", 0)

                ' Owner fallback: with no valid owner given, the account manager becomes the
                ' owner, and with neither the importing user does; owner blank and manager 12
                ' gives owner 12.
                If ContactOwnerKey <= 0 Then
                    If AccountManagerKey > 0 Then
                        .setEntityKey("ContactOwnerKey", AccountManagerKey, False)
                    Else
                        .setEntityKey("ContactOwnerKey", .userKey, False)
                    End If
                End If

                ' This runs after the owner fallback, so the folder is validated as one the
                ' resolved owner may add to; a folder value with no owner key above 0 is a row
                ' error.
                If .getFieldValue("CMFolderKey").Length > 0 Then
                    If .getFieldValue("ContactOwnerKey", 0) <= 0 Then
                        .addRowError("Company Owner is required to determine folder access")
                    Else
                        .setFolderEntityKey("CMFolderKey", f.validFolderAdd(.getFieldValue("ContactOwnerKey"), .getFieldValue("CMFolderKey"), "tCompany"), "company")
                    End If
                End If

                .setEntityKey("SalesPersonKey", f.validUser(.companyKey, .getFieldValue("SalesPersonKey"), False, -1, 0), False)

                .validBoolean("Active", True)
                .validDate("DateConverted")

                .validLength("CustomerID", 50)
                .validBoolean("BillableClient")

                'need to mark billable if customer ID is entered
                If .getFieldValue("CustomerID").Length > 0 And .getFieldValue("BillableClient", 0) = 0 Then
                    ' BillableClient has already been normalized at this point, so it compares as
                    ' 0 here. Setting it before the second validBoolean means a row with a
                    ' CustomerID always counts as billable, and validateData's CustomerID
                    ' requirement only matters when the flag is given without an ID.
                    .setFieldValue("BillableClient", 1)
                End If

                .validBoolean("BillableClient")
                .validBoolean("Overhead")
                .validBoolean("ParentCompany")

                .setEntityKey("ParentCompanyKey", f.validCompanyName(.companyKey, .getFieldValue("ParentCompanyKey")), False)
                .validBoolean("ClientDownloaded")
                .validNumber("NextProjectNum")
                .validNumber("NextCampaignNum", , False)

                'Client bill info
                .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")), False)
                .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")), False)
                .setEntityKey("VendorSalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("VendorSalesTaxKey")), False)
                .setEntityKey("VendorSalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("VendorSalesTax2Key")), False)

                .setEntityKey("DefaultSalesAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("DefaultSalesAccountKey"), False, False, -1, .userKey, 0), False)
                .setEntityKey("InvoiceTemplateKey", f.ValidInvoiceTemplate(.companyKey, .getFieldValue("InvoiceTemplateKey")), False)
                .setEntityKey("LayoutKey", f.ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"), False)

                .setListEntityKey("DefaultBillingMethod", f.validBillingMethod(.getFieldValue("DefaultBillingMethod")))

                .validBoolean("DefaultExpensesNotIncluded")
                ' The retainer is only looked up when the default billing method is 3, and it is
                ' matched against the row's own CompanyKey.
                If .getFieldValue("DefaultBillingMethod", 0) = 3 Then
                    .setEntityKey("DefaultRetainerKey", f.ValidRetainer(.companyKey, .getFieldValue("CompanyKey", 0), .getFieldValue("DefaultRetainerKey")), False)
                End If
                .setListEntityKey("OneInvoicePer", f.validOneInvoicePer(.getFieldValue("OneInvoicePer")))
                ' The line format is checked against the OneInvoicePer value just resolved, with
                ' -1 passed as the fallback when that field is blank.
                .setListEntityKey("DefaultARLineFormat", f.validOneLinePer(CInt(.getFieldValue("OneInvoicePer", -1)), .getFieldValue("DefaultARLineFormat"), .companyKey))
                .setEntityKey("PaymentTermsKey", f.ValidPaymentTerms(.companyKey, .getFieldValue("PaymentTermsKey")), False)

                .setEntityKey("BillingBase", f.ValidBillingBase(.companyKey, .getFieldValue("BillingBase")), False)
                .validNumber("BillingAdjPercent")
                .setEntityKey("BillingAdjBase", f.ValidBillingBaseAdjBase(.companyKey, .getFieldValue("BillingAdjBase")), False)

                .setEntityKey("EstimateTemplateKey", f.ValidEstimateTemplate(.companyKey, .getFieldValue("EstimateTemplateKey")), False)
                .validLength("CardHolderName", 250)
                .validLength("CCNumber", 200)
                .validLength("ExpMonth", 2)
                .validLength("ExpYear", 2)
                .validLength("CVV", 10)

                .setEntityKey("DefaultTeamKey", f.ValidTeamName(.companyKey, .getFieldValue("DefaultTeamKey")), False)
                ' validRateFrom returns a negative number when the text is not recognized, and the
                ' company preference row then supplies the source; a preference of 2 is stored as
                ' 2, while a preference of 0 is stored as -1.
                GLCompanyKey = f.validRateFrom(.getFieldValue("GetRateFrom"))
                If GLCompanyKey < 0 Then
                    preferenceCompany = f.GetPreferenceRow(.companyKey)
                    GLCompanyKey = IIf(OverrideBlank(preferenceCompany.Item("GetRateFrom"), -1, "") = 0, -1, OverrideBlank(preferenceCompany.Item("GetRateFrom"), -1, ""))
                End If
                .setEntityKey("GetRateFrom", GLCompanyKey, False)
                .validNumber("HourlyRate")

                .setEntityKey("TimeRateSheetKey", f.ValidServiceRateSheet(.companyKey, .getFieldValue("TimeRateSheetKey")), False)
                .setEntityKey("TitleRateSheetKey", f.ValidTitleRateSheet(.companyKey, .getFieldValue("TitleRateSheetKey")), False)

                GLCompanyKey = f.validMarkupFrom(.getFieldValue("GetMarkupFrom"))
                If GLCompanyKey < 0 Then
                    ' The preference row is fetched at most once; if the rate source already
                    ' loaded it, the same row is reused.
                    If preferenceCompany Is Nothing Then
                        preferenceCompany = f.GetPreferenceRow(.companyKey)
                    End If
                    GLCompanyKey = IIf(OverrideBlank(preferenceCompany.Item("GetMarkupFrom"), -1, "") = 0, -1, OverrideBlank(preferenceCompany.Item("GetMarkupFrom"), -1, ""))
                End If
                .setEntityKey("GetMarkupFrom", GLCompanyKey, False)
                .validBoolean("LockLaborRate")
                .validBoolean("LockMarkupFrom")
                .validNumber("ItemMarkup")
                .validNumber("IOCommission")
                .validNumber("BCCommission")
                .setEntityKey("ItemRateSheetKey", f.ValidItemRateSheet(.companyKey, .getFieldValue("ItemRateSheetKey")), False)
                .setListEntityKey("IOBillAt", f.validBillAtType(.getFieldValue("IOBillAt")))
                .setListEntityKey("BCBillAt", f.validBillAtType(.getFieldValue("BCBillAt")))
                .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")), False)

                .validLength("VendorID", 50)
                ' A VendorID with a blank Vendor flag marks the row as a vendor before
                ' validBoolean normalizes the flag, so validateData then requires the VendorID it
                ' already has.
                If .getFieldValue("VendorID").Length > 0 And .getFieldValue("Vendor").Length = 0 Then
                    .setFieldValue("Vendor", 1)
                End If
                .validBoolean("Vendor")
                .validBoolean("VCardAccepted")
                ' VCardAccepted only stays set for vendors; Vendor 0 with VCardAccepted 1 becomes
                ' VCardAccepted 0.
                If OverrideBlank(.getFieldValue("Vendor"), 0, "") = 0 Then
                    If OverrideBlank(.getFieldValue("VCardAccepted"), 0, "") = 1 Then
                        .setFieldValue("VCardAccepted", 0)
                    End If
                End If

                .validBoolean("Vendor")
                .validBoolean("OverheadVendor")
                .validBoolean("OnHold")
                .validBoolean("VendorDownloaded")
                .validNumber("TermsPercent")
                .validNumber("TermsDays")
                .validNumber("TermsNet")

                .setEntityKey("DefaultExpenseAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("DefaultExpenseAccountKey"), False, False, -1, .userKey, 0), False)
                .setEntityKey("DefaultAPAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("DefaultAPAccountKey"), False, False, -1, .userKey, 0), False)

                .setEntityKey("Type1099", f.valid1099Form(.getFieldValue("Type1099")), True)
                ' The box is checked only when given, and against the Type1099 value resolved just
                ' above, because whether a box is valid depends on the form type.
                If .getFieldValue("Box1099").Length > 0 Then
                    If f.valid1099Box(.getFieldValue("Box1099"), .getFieldValue("Type1099")) = False Then
                        .addRowError("The value '" & .getFieldValue("Box1099") & "' in field 1099 Box is not valid")
                    End If
                End If

                .validLength("EINNumber", 100)
                .validLength("DefaultMemo", 500)
                'companies cannot be created here only added. need to make sure that the name being provided contains at least one address
                If .getFieldValue("CompanyKey", 0) = 0 Then
                    ' A new row (CompanyKey 0) has no stored addresses to search, so only "Main
                    ' Address" or a blank is kept and any other name becomes key 0. For an
                    ' existing company the name is looked up among that company's addresses.
                    If .getFieldValue("PaymentAddressKey") <> "Main Address" And .getFieldValue("PaymentAddressKey") <> "" Then
                        .setEntityKey("PaymentAddressKey", 0, False) 'this address is not valid
                    End If
                Else
                    .setEntityKey("PaymentAddressKey", f.ValidAddressName(.getFieldValue("CompanyKey", 0), .getFieldValue("PaymentAddressKey")), False)
                End If
                .validBoolean("CCAccepted")
                .validBoolean("VCardAccepted")
                .validLength("DBA", 200)
                .validBoolean("UseDBAForPayment")
                .validBoolean("OnePaymentPerVoucher")

                Dim gl As ASObject
                Dim divA As ASObject, divs As ArrayList, div As ASObject
                Dim products As ArrayList, product As ASObject

                ' Each semicolon-separated value that resolves to a key above 0 becomes a selected
                ' access entry. A result of 0 adds a row error naming the value, and a negative
                ' result is skipped with no error. "A;B" with A valid and B unknown gives one
                ' entry and one error.
                If .columnExists("GLCompanies") Then
                    Dim accessList As New ArrayList
                    Dim glCompanyAccessArr As String() = .getFieldValue("GLCompanies").Split(CChar(";"))
                    For Each glCompanyAccessStr As String In glCompanyAccessArr
                        gl = New ASObject
                        GLCompanyKey = f.ValidGLCompany(.companyKey, glCompanyAccessStr)
                        If GLCompanyKey > 0 Then
                            gl("GLCompanyKey") = GLCompanyKey
                            gl("Selected") = 1
                            accessList.Add(gl)
                        ElseIf GLCompanyKey = 0 Then
                            .addRowError("The value '" & glCompanyAccessStr & "' in field GL Companies is not a valid GL Company")
                        End If
                        ' The field is reassigned on every pass, so after the loop it holds the
                        ' array of every accepted entry.
                        .setFieldValue("tGLCompanyAccess", accessList.ToArray())
                    Next
                End If

                ' Divisions and products are not looked up here. Each semicolon-separated name
                ' becomes one item under "importedItems" in the child field, so "East;West" gives
                ' two division items.
                If .columnExists("Divisions") Then
                    divA = New ASObject
                    divs = New ArrayList
                    Dim divsArr As String() = .getFieldValue("Divisions").Split(CChar(";"))
                    For Each divStr As String In divsArr
                        div = New ASObject
                        div("DivisionName") = divStr
                        divs.Add(div)
                    Next
                    divA.Add("importedItems", divs.ToArray())
                    .setFieldValue("tClientDivision", divA)
                End If

                If .columnExists("Products") Then
                    divA = New ASObject
                    products = New ArrayList
                    Dim prodsArr As String() = .getFieldValue("Products").Split(CChar(";"))
                    For Each prodStr As String In prodsArr
                        div = New ASObject
                        div("ProductName") = prodStr
                        products.Add(div)
                    Next
                    divA.Add("importedItems", products.ToArray())
                    .setFieldValue("tClientProduct", divA)
                End If

                'validate currency
                If .s.Session("MultiCurrency") = 1 Then
                    ' Currency is only checked in multi-currency sessions, and the code is
                    ' uppercased first, so a lowercase code is looked up the same as its uppercase
                    ' form.
                    Dim currency As String = ""
                    currency = UCase(.getFieldValue("CurrencyID"))
                    If currency.Length > 0 Then
                        Dim curCheck As Long = f.validCurrency(.companyKey, currency)
                        ' A result of 0 accepts the code, -1 and -3 add row errors, and -2 clears
                        ' the currency without an error. Any other code passes without action.
                        Select Case curCheck
                            Case 0
                                'do nothing... it's good
                            Case -1
                                .addRowError("Invalid currency")
                            Case -2
                                .setFieldValue("CurrencyID", "") ' blank it out
                            Case -3
                                .addRowError("You must have a bank account for this currency")
                        End Select

                    End If
                End If

                ' This also counts errors recorded by the earlier valid* and setEntityKey calls,
                ' not only those added in this method.
                Return Not .rowErrorsExist

            End With

        End Function

        ''' <summary>
        ''' Required fields are checked apart from the lookups. CustomerID is needed only when
        ''' BillableClient is 1 and VendorID only when Vendor is 1, with 0 passed to OverrideBlank
        ''' as the fallback for a blank flag.
        ''' </summary>
        Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

            With validation

                .required("CompanyName")

                If OverrideBlank(.getFieldValue("BillableClient"), 0, "") = 1 Then
                    .required("CustomerID")
                End If

                If OverrideBlank(.getFieldValue("Vendor"), 0, "") = 1 Then
                    .required("VendorID")
                End If

                Return Not .rowErrorsExist
            End With

        End Function

        ''' <summary>
        ''' Groups the owner company's vListing_Company rows by the requested fields and keeps only
        ''' groups with more than one row. Each group carries its count and either its earliest or
        ''' its latest update date.
        ''' </summary>
        Function findDups(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                'get parms
                Dim fields As Array = parms("fields")
                Dim folderKeys As Array = parms("folderKeys")

                'prep folder keys query
                Dim visibleFolderKeys As String = ""
                Dim ownersFolder As Boolean = False

                ' A mergeDirection of 1 takes each group's earliest update date. Anything else
                ' takes the latest, including a blank value, which falls back to 0.
                Dim dateToUse As String = IIf(OverrideBlank(parms("mergeDirection"), 0, "") = 1, "MIN([Date Updated]) AS [Date Updated],", "MAX([Date Updated]) AS [Date Updated],")

                'set up select clause, joins, and where clause
                Dim selectClause As String = "SELECT 0 AS selected, '' AS status, " & dateToUse & " COUNT(*) AS total"
                Dim fromClause As String = "FROM vListing_Company (nolock) "
                Dim whereClause As String = "WHERE OwnerCompanyKey = " & companyKey.ToString & " "
                Dim groupClause As String = "GROUP BY "

                Dim havingClause As String = "HAVING COUNT(*) > 1"

                'loop through selected fields
                For Each field As String In fields
                    ' Field names are joined straight into the SQL, so each must be one word such
                    ' as CompanyName or a bracketed name such as [Date Updated]. Any other value
                    ' returns the response without running a query.
                    If Not Regex.IsMatch(field & "", "^(\w+|\[[^\]]+\])$") Then Return response
                    selectClause &= ", " & field
                    ' Rows with a null in a chosen field are left out, so nulls are never grouped
                    ' together as duplicates.
                    whereClause &= "AND " & field & " IS NOT NULL "
                    ' "GROUP BY " is nine characters long, so a comma is added only once a field
                    ' follows it; CompanyName and Phone give "GROUP BY CompanyName,Phone".
                    If groupClause.Length > 9 Then groupClause &= ","
                    groupClause &= field
                Next

                'determine if the user should see records that aren't in a folder or that have no folder
                For f As Integer = 0 To folderKeys.Length - 1
                    ' Every folder key goes through CLng, so only numbers reach the IN list. A key
                    ' of 0 also admits rows with no folder: keys 0 and 7 give " AND (CMFolderKey
                    ' IN (0,7) OR CMFolderKey IS NULL) ". With no folder keys, no folder filter is
                    ' added.
                    If visibleFolderKeys.Length > 0 Then visibleFolderKeys &= ","
                    visibleFolderKeys &= CLng(folderKeys(f)).ToString()
                    If folderKeys(f) = 0 Then ownersFolder = True
                Next

                'finish visibleFolderKeys clause
                If visibleFolderKeys.Length > 0 Then
                    visibleFolderKeys = " AND (CMFolderKey IN (" & visibleFolderKeys & ")"
                    If ownersFolder = True Then visibleFolderKeys &= " OR CMFolderKey IS NULL"
                    visibleFolderKeys &= ") "
                End If

                'determine if this user is restricting access by GL Company
                Dim [me] As New DBSession
                ' The user's session is loaded to read RestrictToGLCompany. When it is set, only
                ' companies linked in tGLCompanyAccess to a GL company the user holds in
                ' tUserGLCompanyAccess stay in the result.
                [me].Load("user", userKey, )
                Dim query As String = selectClause & " " & fromClause & whereClause & visibleFolderKeys
                If [me].RestrictToGLCompany Then
                    query &= vbCrLf & " And CompanyKey in ( " & vbCrLf
                    query &= " select distinct company.EntityKey " & vbCrLf
                    query &= " from            tGLCompanyAccess company (nolock) " & vbCrLf
                    query &= " inner join      tUserGLCompanyAccess me (nolock) on company.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                    query &= " where           me.UserKey = " & userKey & vbCrLf
                    query &= " and             company.Entity = 'tCompany' " & vbCrLf
                    query &= " ) " & vbCrLf
                End If

                ' GROUP BY and HAVING go last because they must follow the whole WHERE clause,
                ' including any GL company condition.
                query &= groupClause & " " & havingClause

                'run query
                db.RemoveParameters() 'in case rollup was run, clear them out
                dt = db.ExecuteDataTable(CommandType.Text, query)

                'prep response
                MyBase.addTable(dt, "dups")
                ' The grouped rows go back under the table name "dups".
                Return setResponse()

            End If

            ' When initRequest fails, the response is returned without any query being run.
            Return response

        End Function    'findDups

        ''' <summary>
        ''' Returns every listing column for the companies that match all criteria, within the same
        ''' owner, folder and GL company limits as findDups, ordered by update date.
        ''' </summary>
        Function getDetailRows(ByVal request As Object)

            If initRequest(request) Then

                'get parms
                Dim criteria As Array = parms("criteria")
                Dim folderKeys As Array = parms("folderKeys")

                'prep folder keys query
                Dim visibleFolderKeys As String = ""
                Dim ownersFolder As Boolean = False

                'set up select clause, joins, and where clause
                Dim selectClause As String = "SELECT 0 AS selected, '' AS status, * FROM vListing_Company (nolock) "
                Dim whereClause As String = "WHERE OwnerCompanyKey = " & companyKey.ToString & " "
                ' The fallback here is 1, so a blank mergeDirection sorts ASC with the oldest
                ' first, and any value other than 1 sorts DESC. Direction 1 favors the earliest
                ' date here as it does in findDups.
                Dim orderClause As String = "ORDER BY [Date Updated] " & IIf(OverrideBlank(parms("mergeDirection"), 1, "") = 1, "ASC", "DESC")

                'loop through criteria
                For Each crit As String In criteria
                    ' Each criterion is "column|value", and the column must pass the same
                    ' identifier pattern as in findDups.
                    Dim cl() As String = crit.Split("|")
                    If Not Regex.IsMatch(cl(0), "^(\w+|\[[^\]]+\])$") Then Return response
                    ' The literal value NULL becomes an IS NULL test. Any other value is compared
                    ' as a quoted string with its single quotes doubled, so "Phone|A'B" gives AND
                    ' Phone = 'A''B'.
                    If cl(1) = "NULL" Then
                        whereClause &= "AND " & cl(0) & " IS NULL "
                    Else
                        whereClause &= "AND " & cl(0) & " = '" & cl(1).Replace("'", "''") & "'"
                    End If
                Next

                'determine if the user should see records that aren't in a folder or that have no folder
                For f As Integer = 0 To folderKeys.Length - 1
                    ' Builds the same numeric folder list as findDups, where a key of 0 also
                    ' admits rows with no folder.
                    If visibleFolderKeys.Length > 0 Then visibleFolderKeys &= ","
                    visibleFolderKeys &= CLng(folderKeys(f)).ToString()
                    If folderKeys(f) = 0 Then ownersFolder = True
                Next

                'finish visibleFolderKeys clause
                If visibleFolderKeys.Length > 0 Then
                    visibleFolderKeys = " AND (CMFolderKey IN (" & visibleFolderKeys & ")"
                    If ownersFolder = True Then visibleFolderKeys &= " OR CMFolderKey IS NULL"
                    visibleFolderKeys &= ") "
                End If

                'determine if this user is restricting access by GL Company
                Dim [me] As New DBSession
                [me].Load("user", userKey, )
                Dim query As String = selectClause & whereClause & visibleFolderKeys
                ' Applies the same GL company restriction as findDups, based on the current user's
                ' session.
                If [me].RestrictToGLCompany Then
                    query &= vbCrLf & " And CompanyKey in ( " & vbCrLf
                    query &= " select distinct company.EntityKey " & vbCrLf
                    query &= " from            tGLCompanyAccess company (nolock) " & vbCrLf
                    query &= " inner join      tUserGLCompanyAccess me (nolock) on company.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                    query &= " where           me.UserKey = " & userKey & vbCrLf
                    query &= " and             company.Entity = 'tCompany' " & vbCrLf
                    query &= " ) " & vbCrLf
                End If

                ' ORDER BY is appended after every condition so that it closes the statement.
                query &= orderClause

                'run query
                db.RemoveParameters() 'in case rollup was run, clear them out
                dt = db.ExecuteDataTable(CommandType.Text, query)

                'prep response
                MyBase.addTable(dt, "details")
                ' The matching rows go back under the table name "details".
                Return setResponse()

            End If

            ' When initRequest fails, the response is returned without any query being run.
            Return response

        End Function

    End Class

End Namespace
