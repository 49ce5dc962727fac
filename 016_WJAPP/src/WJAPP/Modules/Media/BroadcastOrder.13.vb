' Checks and fills in imported broadcast purchase orders through the framework's IValidation
' contract, one row at a time. prepImport branches on the row's field scope: header rows turn raw
' values into keys (GL company, vendor, project, currency, taxes, field set) and copy several
' results onto every detail row with setValueOnEveryDetailRow. Detail rows then read those copied
' values (HeaderGLCompanyKey, DefaultProjectKey, ExchangeRate, SalesTaxKey), so they see them only
' if the header was prepared first. validateData adds required-field checks driven by rights
' preferences, and both return true only when no row errors are recorded.
Imports GALTEVIO.Framework


Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
    Inherits RemoteObjectHandler
    Implements IValidation


    ''' <summary>
    ''' Resolves the current row's raw import values into entity keys, fills defaults and records
    ''' row errors on validation; the result is the negation of rowErrorsExist after the pass.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport


        ' projectKey is reused in the header branch to hold the media estimate key once the
        ' project key has been copied to the detail rows.
        Dim projectKey As Int64 = 0
        Dim glCompanyKey As Int64 = 0
        Dim vendorKey As Int64 = 0
        Dim restrictToGLCompany As Boolean = False
        Dim currencyID As String = ""
        Dim exchangeRate As Double = 0
        Dim pCurrencyID As String = ""
        Dim projectRow As DataRow
        Dim fieldSet As Int64 = 0

        'Formatting the fields in preperation for insersion of defaults, etc.

        With validation
            ' The GL company restriction comes from the user's rights preferences and falls back
            ' to False when the preference is missing.
            restrictToGLCompany = u.convertBoolean(.rights.Pref("RestrictToGLCompany"), False)

            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFields Then

                ' Every imported header gets POKind 2, the same kind passed to validPurchaseOrder
                ' and validCompanyMediaID below.
                .setEntityKey("POKind", 2)

                ' A positive result means the order number already exists for kind 2, so the row
                ' is rejected rather than creating a duplicate.
                If f.validPurchaseOrder(.companyKey, .getFieldValue("PurchaseOrderNumber", 0), 2, -1) > 0 Then
                    .addRowError("This Order Number has already been used")
                End If

                If restrictToGLCompany Then
                    glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If

                .setEntityKey("GLCompanyKey", glCompanyKey)

                ' The restricted vendor lookup is used only when restriction is on and the GL
                ' company resolved to a positive key; otherwise any valid vendor is accepted.
                If restrictToGLCompany And glCompanyKey > 0 Then
                    vendorKey = f.ValidVendorRestrict(.companyKey, .getFieldValue("VendorKey"), 0, -1, glCompanyKey, .userKey)
                Else
                    vendorKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"))
                End If

                .setEntityKey("VendorKey", vendorKey)

                Dim defaultAddressKey As Int64 = 0
                ' Address fields are overwritten only when the vendor resolved and has a default
                ' address key above 0; a blank DefaultAddressKey becomes 0 and skips the copy.
                If vendorKey > 0 Then
                    Dim vendorRow As DataRow = f.GetCompanyRow(vendorKey)
                    defaultAddressKey = u.OverrideBlank(vendorRow("DefaultAddressKey"), 0)

                    If defaultAddressKey > 0 Then
                        ' vendorRow is reused to hold the address row, and a missing address
                        ' (Nothing) leaves the imported address fields unchanged.
                        vendorRow = getAddressByAddressKey(defaultAddressKey)
                        If Not IsNothing(vendorRow) Then
                            .setFieldValue("Address1", u.OverrideNull(vendorRow("Address1")))
                            .setFieldValue("Address2", u.OverrideNull(vendorRow("Address2")))
                            .setFieldValue("Address3", u.OverrideNull(vendorRow("Address3")))
                            .setFieldValue("City", u.OverrideNull(vendorRow("City")))
                            .setFieldValue("State", u.OverrideNull(vendorRow("State")))
                            .setFieldValue("PostalCode", u.OverrideNull(vendorRow("PostalCode")))
                            .setFieldValue("Country", u.OverrideNull(vendorRow("Country")))
                        End If
                    End If
                End If

                ' With multi-currency on, the ID is upper-cased before lookup: -3 and -1 become
                ' row errors, -2 clears the currency and sets the rate to 1, and any other result
                ' keeps the imported values. A blank currency also gets rate 1.
                If u.convertBoolean(.rights.Pref("MultiCurrency"), False) = True Then
                    Dim lookup As Int64
                    currencyID = UCase(.getFieldValue("CurrencyID"))
                    If currencyID.Length > 0 Then
                        lookup = f.validCurrency(.companyKey, currencyID)
                        Select Case lookup
                            Case -3
                                .addRowError("You must have a bank account for this currency")
                            Case -1
                                .addRowError("Invalid currency")
                            Case -2
                                .setFieldValue("CurrencyID", "")
                                .setFieldValue("ExchangeRate", 1)
                        End Select
                    Else
                        .setFieldValue("ExchangeRate", 1)
                    End If
                End If

                ' A zero or negative rate is replaced with 1 whether or not multi-currency is on,
                ' and the final rate is copied to every detail row for their line amount
                ' conversion.
                If .getFieldValue("ExchangeRate", 1.0) <= 0 Then .setFieldValue("ExchangeRate", 1)
                exchangeRate = .getFieldValue("ExchangeRate", 1.0, 6)
                .setValueOnEveryDetailRow("ExchangeRate", exchangeRate)

                .setEntityKey("PurchaseOrderTypeKey", f.validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey")))

                ' The project is validated across all active statuses, and its key is copied to
                ' detail rows as DefaultProjectKey for rows without their own ProjectKey column.
                projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, ProjectActiveStatus.All, -1, 1, 0)
                .setEntityKey("ProjectKey", projectKey)
                .setValueOnEveryDetailRow("DefaultProjectKey", projectKey)

                If projectKey > 0 Then
                    projectRow = f.GetProjectRow(projectKey)

                    ' The header takes the project's currency as PCurrencyID, and the flight dates
                    ' default to the project start and complete dates only when left blank.
                    pCurrencyID = u.OverrideBlank(projectRow("CurrencyID"), "")
                    .setFieldValue("PCurrencyID", pCurrencyID)

                    If .getFieldValue("FlightStartDate") = String.Empty Then .setFieldValue("FlightStartDate", projectRow("startDate"))
                    If .getFieldValue("FlightEndDate") = String.Empty Then .setFieldValue("FlightEndDate", projectRow("CompleteDate"))
                End If

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                .validLength("Contact", 200)
                .validDate("PODate")
                .validDate("DueDate")
                .validDate("FlightStartDate")
                .validDate("FlightEndDate")
                .validLength("OrderedBy", 200)
                .setEntityKey("HeaderTextKey", f.validStandardText(.companyKey, .getFieldValue("HeaderTextKey")))
                .setEntityKey("FooterTextKey", f.validStandardText(.companyKey, .getFieldValue("FooterTextKey")))
                .setEntityKey("ApprovedByKey", f.validUser(.companyKey, .getFieldValue("ApprovedByKey")))
                .setEntityKey("CompanyMediaKey", f.validCompanyMediaID(.companyKey, .getFieldValue("CompanyMediaKey"), 2))

                'validate the Approved, and ApprovedByKey Fields
                If .validBoolean("Approved") Then
                    If .getFieldValue("Approved") Then
                        If .getFieldValue("ApprovedByKey", 0) < 1 Then
                            .addRowError("You may not insert an approved order without a valid approver")
                        End If
                    End If
                End If

                'get the media estimate key
                projectKey = f.ValidMediaEstimate(.companyKey, .getFieldValue("MediaEstimateKey"))
                .setEntityKey("MediaEstimateKey", projectKey)
                .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
                .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))
                ' These reads happen after setEntityKey, so the detail rows receive the resolved
                ' GL company and tax keys, or 0 when none is present.
                .setValueOnEveryDetailRow("HeaderGLCompanyKey", .getFieldValue("GLCompanyKey", 0))
                .setValueOnEveryDetailRow("SalesTaxKey", .getFieldValue("SalesTaxKey", 0))
                .setValueOnEveryDetailRow("SalesTax2Key", .getFieldValue("SalesTax2Key", 0))

                'look up fieldset
                fieldSet = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                ' The field set key is stored, tagged "PO Header", only when it resolves to a
                ' positive key.
                If fieldSet > 0 Then
                    .setEntityKey("FieldSetKey", fieldSet, , "PO Header")
                End If


            Else  'Detail Fields

                ' Detail rows use the GL company the header branch copied onto them, or 0 when the
                ' header did not supply one.
                glCompanyKey = .getFieldValue("HeaderGLCompanyKey", 0)

                If .columnExists("FieldSetKey") Then
                    fieldSet = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                Else
                    fieldSet = f.validFieldSetID(.companyKey, .getFieldValue("FieldSetKey"))
                End If
                .setEntityKey("FieldSetKey", fieldSet)

                ' Without a ProjectKey column the row takes the header's project, or -1 if none
                ' was copied; with the column, the row's own value is validated.
                If Not .columnExists("ProjectKey") Then
                    projectKey = .getFieldValue("DefaultProjectKey", -1)
                Else
                    projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, ProjectActiveStatus.All, -1, 1, 0)
                End If
                .setEntityKey("ProjectKey", projectKey)

                If projectKey > 0 Then
                    projectRow = f.GetProjectRow(projectKey)
                    pCurrencyID = u.OverrideNull(projectRow("CurrencyID"), "")
                    .setFieldValue("PCurrencyID", pCurrencyID)
                End If

                ' The project exchange rate becomes 1 when it is zero or negative or the project
                ' has no currency. For example, a project with a blank CurrencyID gives
                ' PExchangeRate 1 whatever was imported.
                If .getFieldValue("PExchangeRate", 1.0) <= 0 Or .getFieldValue("PCurrencyID").Length = 0 Then
                    .setFieldValue("PExchangeRate", 1)
                End If

                ' A Task column with a negative project key is an error; with a key of 0 the task
                ' is left unvalidated.
                If .columnExists("TaskKey") Then
                    If projectKey < 0 Then
                        .addRowError("You may not specify a Task ID without providing a valid Project Number")
                    ElseIf projectKey > 0 Then
                        .setEntityKey("TaskKey", f.ValidTask(projectKey, .getFieldValue("TaskKey")))
                    End If
                End If
                'validate office
                If restrictToGLCompany And glCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , glCompanyKey))
                Else
                    .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                End If

                .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))


                'validate item
                If restrictToGLCompany And glCompanyKey > 0 Then
                    .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.Inventory, , glCompanyKey))
                Else
                    .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.Inventory))
                End If

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))

                'validate taxable status
                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)

                .validNumber("SalesTax1Amount", 0.0, False)
                .validNumber("SalesTax2Amount", 0.0, False)
                .validNumber("Markup", 0, False)
                .validNumber("Quantity", 0, False)
                .validLength("UnitDesc", 30)
                .validBoolean("Billable")
                .validNumber("GrossAmount", 0.0, False)
                .validNumber("TotalCost", 0.0, False)

                .validLength("OrderDays", 50)
                .validLength("OrderTime", 50)
                .validLength("OrderLength", 50)


                'convert all currency amounts
                Dim totalCost, totalAmount As Double
                ' Both exchange rates must already be settled above, since convertLineAmount reads
                ' ExchangeRate and PExchangeRate. The converted TotalCost becomes PTotalCost and
                ' the converted GrossAmount becomes BillableCost.
                totalCost = .convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                totalAmount = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")
                .setFieldValue("PTotalCost", totalCost)
                .setFieldValue("BillableCost", totalAmount)


                ' Supplying a tax amount or tax key column switches the Taxable flag on when it is
                ' still 0.
                If (.columnExists("SalesTax1Amount") Or .columnExists("SalesTaxKey")) And .getFieldValue("Taxable", 0) = 0 Then .setFieldValue("Taxable", 1)
                If (.columnExists("SalesTax2Amount") Or .columnExists("SalesTax2Key")) And .getFieldValue("Taxable2", 0) = 0 Then .setFieldValue("Taxable2", 1)

                'make sure a sales tax code exists when a tax amount is specified
                If .columnExists("SalesTax1Amount") And .getFieldValue("SalesTaxKey", 0) = 0 Then .addRowError("You may not specify a sales tax amount without a valid Sales Tax ID")

                If .columnExists("SalesTax2Amount") And .getFieldValue("SalesTax2Key", 0) = 0 Then .addRowError("You may not specify a sales tax 2 amount without a valid Sales Tax 2 ID")

                ' The combined tax is written only when either amount is positive. For example,
                ' 5.00 and 2.50 give SalesTaxAmount 7.50, while two zeros leave the field
                ' untouched.
                If .getFieldValue("SalesTax1Amount", 0.0) > 0 Or .getFieldValue("SalesTax2Amount", 0.0) > 0 Then
                    .setFieldValue("SalesTaxAmount", .getFieldValue("SalesTax1Amount", 0.0) + .getFieldValue("SalesTax2Amount", 0.0))
                End If

                .validDate("DetailOrderDate")
                .validDate("DetailOrderEndDate")

                .validDate("UserDate1")
                .validDate("UserDate2")
                .validDate("UserDate3")
                .validDate("UserDate4")
                .validDate("UserDate5")
                .validDate("UserDate6")

            End If 'End of Else detail portion

        End With 'End of with validation

        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' Adds required-field errors after preparation: headers always need VendorKey and PODate,
    ''' detail rows always need both order dates, and the other fields depend on rights preferences.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData

        Dim func As New Functions


        With validation

            '' these conditions apply to all line records
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFields Then

                .required("VendorKey")     'Vendor

                If u.convertBoolean(.rights.Pref("RequireGLCompany"), False) Then
                    .required("GLCompanyKey")
                End If

                If u.convertBoolean(.rights.Pref("RequireClasses"), False) Then
                    .required("ClassKey")   'Class
                End If

                If u.convertBoolean(.rights.Pref("BCRequireStations"), False) Then
                    .required("CompanyMediaKey")    'Station
                End If

                .required("PODate")             'PO Date

            Else
                .required("DetailOrderDate")                'Order Date
                .required("DetailOrderEndDate")                'Order End Date


                ' TaskKey is required only when the preference is on and the detail row has its
                ' own ProjectKey column.
                If u.convertBoolean(.rights.Pref("RequireTasks"), False) And .columnExists("ProjectKey") Then
                    .required("TaskKey")    'Task
                End If

                If u.convertBoolean(.rights.Pref("RequireItems"), False) Then
                    .required("ItemKey")    'Item
                End If

                If u.convertBoolean(.rights.Pref("RequireDepartment"), False) Then
                    .required("DepartmentKey")
                End If

                If u.convertBoolean(.rights.Pref("RequireClasses"), False) Then
                    .required("ClassKey")   'Class
                End If

                If u.convertBoolean(.rights.Pref("RequireOffice"), False) Then
                    .required("OfficeKey")  'Office
                End If


            End If

        End With
        ' Any row errors recorded by prepImport on the same validation object also make this
        ' return False.
        Return Not validation.rowErrorsExist

    End Function


    ''' <summary>
    ''' Clears the parameters on the shared d object first so values from earlier calls do not carry
    ''' into sptAddressGet. Callers must handle a result of Nothing.
    ''' </summary>
    Public Function getAddressByAddressKey(addressKey As Object) As DataRow

        d.RemoveParameters()
        d.AddParameter("@AddressKey", addressKey)
        Return d.ExecuteDataRow("sptAddressGet")

    End Function

End Class
End Namespace
