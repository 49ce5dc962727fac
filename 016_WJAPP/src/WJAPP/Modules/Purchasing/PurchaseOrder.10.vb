' Inserts a purchase order and its lines from a request, can approve it afterwards, and supplies
' the two import validation hooks for purchase orders. UpdateEDI creates the header through
' updateAddData, then calls updateDetail once per inserted line with the new key. If the order is
' flagged approved, it re-reads the saved order and calls approve. prepImport and validateData
' each run in a header-only pass and a detail-row pass. The header pass writes values such as the
' exchange rate, default project, GL company and sales tax keys onto every detail row, and the
' line pass reads them back. The methods share the class-level response, parms, errorsExist and
' the data helper d.
Imports WJAPP.Modules.Authentication
Imports WJAPP.Modules.SalesTax
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports WJRpt
Imports WJ.API
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' Distinguishes purchase, insertion and broadcast orders; by the language defaults its members
    ''' have the values 0, 1 and 2.
    ''' </summary>
    Enum POKind
        PurchaseOrder
        InsertionOrder
        BroadcastOrder
    End Enum

    ''' <summary>
    ''' Returns the shared response with PurchaseOrderKey set, even when the insert failed and the
    ''' key is 0.
    ''' </summary>
    Public Function UpdateEDI(ByVal request As ASObject) As ASObject
        Dim insertedKey As Long
        Dim newLine As ASObject
        Dim VDResponse As ASObject
        Dim x As ASObject

        ' If request setup fails, nothing is inserted and the response is returned as it stands.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        request("parameters")("SingleExpense") = False

        ' The inserted lines are handed to the header insert as estimated expenses first, and are
        ' later inserted one by one as detail lines.
        request("parameters")("EstimatedExpenses") = parms("lines")("insertedItems")
        VDResponse = updateAddData(request)

        ' A blank key from the header insert becomes 0.
        insertedKey = u.OverrideBlank(VDResponse("key"), 0, "")


        ' On header errors no lines are inserted, and the header call's errors are copied into the
        ' response when it returned any.
        If errorsExist Then
            If Not IsNothing(VDResponse("errors")) Then response("errors") = VDResponse("errors")
        Else

            ' Each line gets the new header key and becomes the dataItem, with an empty lineTaxes
            ' array, so updateDetail sees one line at a time. This is why the header must be
            ' inserted first.
            For Each newLine In request("parameters")("lines")("insertedItems")
                newLine("PurchaseOrderKey") = insertedKey
                request("parameters")("dataItem") = newLine
                request("parameters")("lineTaxes") = New ArrayList().ToArray

                updateDetail(request)

            Next

        End If

        ' Approval runs only if neither the header insert nor any line insert raised errors.
        If Not errorsExist Then
            x = parms("PurchaseOrder")
            If x("Approved") Then
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", insertedKey)
                ' Reloads the saved order so approve receives the stored approver and order number
                ' rather than values from the request.
                Dim ds As System.Data.DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
                If d.Populated Then
                    dt = ds.Tables(0)
                    request("parameters")("PurchaseOrderKey") = insertedKey
                    ' Approval is skipped unless exactly one row comes back.
                    If dt.Rows.Count = 1 Then
                        request("parameters")("ApprovedByKey") = dt.Rows(0)("ApprovedByKey")
                        request("parameters")("PurchaseOrderNumber") = dt.Rows(0)("PurchaseOrderNumber")
                        approve(request)
                    End If

                End If
            End If
        End If

        response("PurchaseOrderKey") = insertedKey
        Return response

    End Function
    ''' <summary>
    ''' Validates and enriches one import row. The header scope resolves keys and pushes shared
    ''' values down to the detail rows; the line scope consumes them. Returns true only if the row
    ''' has no errors.
    ''' </summary>
    Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim projectKey, restrictToKey As Long
        Dim glCompanyKey As Long = 0
        Dim restrictToGLCompany As Boolean = False
        Dim currencyID As String = ""
        Dim exchangeRate As Double = 0.0
        Dim fieldSetKey As Long
        With validation

            ' Read once and used in both scopes. In the line scope the GL company to restrict by
            ' comes from HeaderGLCompanyKey instead.
            restrictToGLCompany = u.convertBoolean(.rights.Pref("RestrictToGLCompany"))


            If .fieldScope = Validation.ValidationFieldScope.fsHeaderOnly Then

                ' A positive result means the order number already exists for this company, so the
                ' row is rejected.
                If f.validPurchaseOrder(.companyKey, .getFieldValue("PurchaseOrderNumber", 0)) > 0 Then .addRowError("This Order Number has already been used")
                If restrictToGLCompany Then
                    glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If

                .setEntityKey("GLCompanyKey", glCompanyKey)

                ' The vendor is restricted to the GL company only when the preference is on and a
                ' GL company actually resolved.
                If restrictToGLCompany And glCompanyKey > 0 Then
                    restrictToKey = f.ValidVendorRestrict(.companyKey, .getFieldValue("VendorKey"), 0, , glCompanyKey, .userKey)
                Else
                    restrictToKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"), 0)
                End If

                .setEntityKey("VendorKey", restrictToKey)

                ' When a vendor resolves, its default address overwrites any address fields
                ' supplied in the import.
                If restrictToKey > 0 Then
                    Dim row As DataRow
                    Dim addressKey As Long
                    row = f.GetCompanyRow(restrictToKey)
                    addressKey = u.OverrideBlank(row("DefaultAddressKey"), 0, "")
                    If addressKey > 0 Then
                        row = getAddressByAddressKey(addressKey)
                        If Not IsNothing(row) Then
                            .setFieldValue("Address1", u.OverrideNull(row("Address1")))
                            .setFieldValue("Address2", u.OverrideNull(row("Address2")))
                            .setFieldValue("Address3", u.OverrideNull(row("Address3")))
                            .setFieldValue("City", u.OverrideNull(row("City")))
                            .setFieldValue("State", u.OverrideNull(row("State")))
                            .setFieldValue("PostalCode", u.OverrideNull(row("PostalCode")))
                            .setFieldValue("Country", u.OverrideNull(row("Country")))
                        End If

                    End If

                End If

                'if provided, ensure that the currency is valid and that a bank account exists in that currency

                If u.convertBoolean(.rights.Pref("MultiCurrency")) = True Then
                    ' Upper-cased before lookup, so "usd" and "USD" are treated the same.
                    currencyID = UCase(.getFieldValue("CurrencyID"))
                    If currencyID.Length > 0 Then
                        ' -1 rejects the row, -2 clears the currency and forces rate 1, -3 rejects
                        ' the row for lack of a bank account. Any other result keeps the ID and
                        ' rate as supplied.
                        Select Case f.validCurrency(.companyKey, currencyID)
                            Case -1
                                .addRowError("Invalid currency")
                            Case -2
                                .setFieldValue("CurrencyID", "")
                                .setFieldValue("ExchangeRate", 1)
                            Case -3
                                .addRowError("You must have a bank account for this currency")
                        End Select
                    Else
                        ' No currency given means the order is in home currency, so the rate is
                        ' set to 1.
                        .setFieldValue("ExchangeRate", 1)

                    End If

                End If

                'fix any blank or invalid exchange rate
                If .getFieldValue("ExchangeRate", 1.0#) <= 0 Then .setFieldValue("ExchangeRate", 1)
                'also fix entire set of rows with same exchange rate

                exchangeRate = .getFieldValue("ExchangeRate", 1.0#, 6)  'for later coversion need to move to body
                ' Copies the header rate, read to 6 decimals, onto every detail row; the line pass
                ' uses it as ExchangeRate in convertLineAmount. For example, a header rate of 0
                ' has already been reset to 1, so each line gets 1.
                .setValueOnEveryDetailRow("ExchangeRate", exchangeRate)

                .setEntityKey("PurchaseOrderTypeKey", f.validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey")))

                'if provided, project must exist and user must have rights to access it
                ' Also, resolve the multicurrency CurrencyID from the header project
                projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                .setEntityKey("ProjectKey", projectKey)
                ' Lines without their own ProjectKey column fall back to this value in the line
                ' pass.
                .setValueOnEveryDetailRow("DefaultProjectKey", projectKey)

                ' The header's PCurrencyID follows the project's currency; it is left unset when
                ' there is no project.
                If projectKey > 0 Then
                    Dim projectRow As DataRow
                    projectRow = f.GetProjectRow(projectKey)


                    ' A blank project currency becomes an empty string.
                    currencyID = u.OverrideBlank(projectRow("CurrencyID"), "")


                    .setFieldValue("PCurrencyID", currencyID)

                End If

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))

                'basic validation of fields
                .validLength("Contact", 200)

                ' Both dates are format-checked here; presence of PODate is enforced in
                ' validateData.
                .validDate("PODate")
                .validDate("DueDate")

                .validLength("OrderedBy", 200)
                .setEntityKey("HeaderTextKey", f.validStandardText(.companyKey, .getFieldValue("HeaderTextKey")))
                .setEntityKey("FooterTextKey", f.validStandardText(.companyKey, .getFieldValue("FooterTextKey")))

                ' Any user type is accepted as approver, but the key must resolve for this
                ' company.
                .setEntityKey("ApprovedByKey", f.validUser(.companyKey, .getFieldValue("ApprovedByKey"), UserType.All, , 0))

                'you have to have an approved entity key if this field is specified

                If .validBoolean("Approved", False) Then
                    ' An order imported as approved must carry a resolved approver key of at least
                    ' 1, or the row is rejected.
                    If .getFieldValue("Approved") Then
                        If .getFieldValue("ApprovedByKey", 0) < 1 Then
                            .addRowError("You may not insert an approved order without a valid approver")
                        End If
                    End If
                End If

                'validate sales tax groups
                .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
                .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))
                ' These three copies are what the line pass reads for GL company restriction and
                ' sales tax defaults.
                .setValueOnEveryDetailRow("HeaderGLCompanyKey", .getFieldValue("GLCompanyKey", 0))
                .setValueOnEveryDetailRow("SalesTaxKey", .getFieldValue("SalesTaxKey", 0))
                .setValueOnEveryDetailRow("SalesTax2Key", .getFieldValue("SalesTax2Key", 0))
                'find and set fieldSetKey
                fieldSetKey = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                ' FieldSetKey is set only when one resolves, and is tagged as "PO Header".
                If fieldSetKey > 0 Then .setEntityKey("FieldSetKey", fieldSetKey, , "PO Header")

            Else 'ENTERING THE LINES


                ' Line scope. The header pass stored the header's GL company on this row, with 0
                ' meaning none.
                glCompanyKey = .getFieldValue("HeaderGLCompanyKey", 0)



                If .columnExists("FieldSetKey") Then
                    fieldSetKey = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                Else
                    fieldSetKey = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                End If

                .setEntityKey("FieldSetKey", fieldSetKey)


                ' Without a ProjectKey column the header default is used. If that is also absent
                ' the key is -1, which rejects any TaskKey column below.
                If Not .columnExists("ProjectKey") Then
                    projectKey = .getFieldValue("DefaultProjectKey", -1)
                Else
                    ' With a ProjectKey column each line's project is validated on its own,
                    ' including the user's access.
                    projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                End If

                .setEntityKey("ProjectKey", projectKey)

                If projectKey > 0 Then
                    Dim projectRow As DataRow
                    projectRow = f.GetProjectRow(projectKey)


                    ' Unlike the header pass, a null currency becomes an empty string here.
                    currencyID = u.OverrideNull(projectRow("CurrencyID"), "")


                    .setFieldValue("PCurrencyID", currencyID)

                End If

                ' The project rate is forced to 1 when it is zero or negative, or when the project
                ' has no currency. For example, a line with PExchangeRate 0.8 but no project
                ' currency ends up with 1.
                If .getFieldValue("PExchangeRate", 1.0#) <= 0 Or .getFieldValue("PCurrencyID").Length = 0 Then .setFieldValue("PExchangeRate", 1)

                'If there is no project key, restricting the task
                ' must be null 
                If .columnExists("TaskKey") Then

                    ' A negative project key, or no project with a task given, rejects the row.
                    ' The task is checked against the project only when the key is positive.
                    If projectKey < 0 Or (projectKey = 0 And .getFieldValue("TaskKey").Length > 0) Then
                        .addRowError("You may not specify a Task ID without providing a valid Project Number")
                    ElseIf projectKey > 0 Then
                        .setEntityKey("TaskKey", f.ValidTask(projectKey, .getFieldValue("TaskKey")))
                    End If
                End If
                'if header glCompanyKey is provided
                ' office, item
                If restrictToGLCompany And glCompanyKey > 0 Then
                    ' Offices are limited to the header's GL company only under the restriction
                    ' preference and a positive header GL company; items below follow the same
                    ' rule.
                    .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , glCompanyKey))
                Else
                    .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                End If

                .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))

                If restrictToGLCompany And glCompanyKey > 0 Then
                    ' Restricted lookup also limits items to purchase items.
                    .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.Purchase, , glCompanyKey))
                Else
                    .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey")))
                End If

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))

                .validBoolean("Taxable", False)

                .validBoolean("Taxable2", False)

                .validNumber("SalesTax1Amount", 0)

                .validNumber("SalesTax2Amount", 0)

                .validNumber("Markup", 0)

                .validNumber("Quantity", 0)
                .validLength("UnitDesc", 30)
                .validBoolean("Billable", False)


                .validNumber("GrossAmount", 0)
                .validNumber("TotalCost", 0)
                .validNumber("UnitCost", 0)
                .validNumber("UnitRate", 0)

                ' Both amounts are converted using the row's ExchangeRate, copied from the header,
                ' and PExchangeRate. The results become the project-currency total and the
                ' billable cost.
                Dim PTotalCost As Double = .convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                Dim PExpenseCost As Double = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")

                .setFieldValue("PTotalCost", PTotalCost)
                .setFieldValue("BillableCost", PExpenseCost)

                ' in some cases, the sales tax amount may be supplied withthe sales tax key in place of the 
                'Taxable field.  If a sales tax amount or key column is provided, then set Taxable to 1

                If (.columnExists("SalesTax1Amount") Or .columnExists("SalesTaxKey")) And .getFieldValue("Taxable", 0) = 0 Then
                    ' The presence of a tax amount or key column turns Taxable on, even if its
                    ' value is blank.
                    .setFieldValue("Taxable", 1)
                End If

                If (.columnExists("SalesTax2Amount") Or .columnExists("SalesTax2Key")) And .getFieldValue("Taxable2", 0) = 0 Then
                    .setFieldValue("Taxable2", 1)
                End If

                If .columnExists("SalesTax1Amount") And .getFieldValue("SalesTaxKey", 0) = 0 Then .addRowError("You may not specify a sales tax amount without a valid Sales Tax ID")

                If .columnExists("SalesTax2Amount") And .getFieldValue("SalesTax2Key", 0) = 0 Then .addRowError("You may not specify a sales tax 2 amount without a valid Sales Tax 2 ID")

                ' SalesTaxAmount is the sum of both amounts: 5.00 and 2.50 give 7.50. If both are
                ' zero, the field is left untouched.
                If .getFieldValue("SalesTax1Amount", 0.0#) > 0 Or .getFieldValue("SalesTax2Amount", 0.0#) > 0 Then
                    .setFieldValue("SalesTaxAmount", .getFieldValue("SalesTax1Amount", 0.0#) + .getFieldValue("SalesTax2Amount", 0.0#))
                End If


            End If

            Return Not .rowErrorsExist
        End With

    End Function

    ''' <summary>
    ''' Runs after prepImport and enforces required fields per scope. The header always needs
    ''' vendor, PO date and ordered-by; other fields depend on company preferences.
    ''' </summary>
    Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        Dim f As New GALTEVIO.Framework.Functions

        With validation

            If .fieldScope = Validation.ValidationFieldScope.fsHeaderOnly Then
                .required("VendorKey")

                If u.convertBoolean(.rights.Pref("RequireGLCompany")) Then
                    .required("GLCompanyKey")
                End If

                If u.convertBoolean(.rights.Pref("RequireClasses")) Then
                    .required("ClassKey")
                End If

                .required("PODate")
                .required("OrderedBy")

            Else

                ' TaskKey is required only when tasks are required and the line supplies its own
                ' ProjectKey column.
                If (u.convertBoolean(.rights.Pref("RequireTasks")) And .columnExists("ProjectKey")) Then
                    .required("TaskKey")
                End If
                If u.convertBoolean(.rights.Pref("RequireItems")) Then .required("ItemKey")
                If u.convertBoolean(.rights.Pref("RequireDepartment")) Then .required("DepartmentKey")

                If u.convertBoolean(.rights.Pref("RequireClasses")) Then
                    .required("ClassKey")
                End If


                If u.convertBoolean(.rights.Pref("RequireOffice")) Then
                    .required("OfficeKey")
                End If
            End If

            ' True only when no required-field or earlier errors are recorded for the row.
            Return Not .rowErrorsExist
        End With

    End Function

    ''' <summary>
    ''' Clears any earlier parameters on the shared helper before running the lookup; the caller
    ''' checks the returned row for Nothing.
    ''' </summary>
    Function getAddressByAddressKey(ByVal addressKey) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@AddressKey", addressKey)
        Return d.ExecuteDataRow("sptAddressGet")
    End Function


End Class
End Namespace
