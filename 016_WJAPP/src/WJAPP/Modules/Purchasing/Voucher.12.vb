' Prepares and checks imported voucher rows through the framework's validation object, handling
' header rows and detail rows in separate branches chosen by the field scope. prepImport turns
' entered IDs into keys, fills defaults and copies header values such as HeaderGLCompanyKey,
' VendorKey, VoucherType and ProjectKeyHeader onto every detail row. The detail branch reads those
' copied values, so a header row has to be prepped before its detail rows for them to be present.
' validateData then enforces required fields driven by company preferences. Both methods report
' success only when no row errors have built up on the validation object.
Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Errors are added to the row as each step runs, and processing does not stop at the first
    ''' one, so one pass can report several problems; the result is True only when no row error
    ''' exists at the end.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim glCompanyKey As Long = 0 'The single account level company from the GL Company Key
        Dim targetGLCompanyKey As Long = 0 'If we are at the account level and allowing cross company editing
        Dim useRestrictByCompany As Boolean = False

        Dim vendorKey As Long = 0
        Dim clientKey As Long = 0
        Dim currencyID As String = ""
        Dim PcurrencyID As String = ""
        Dim row As DataRow
        Dim projectKey As Long

        With validation
            Dim f As New GALTEVIO.Framework.Functions
            ' This preference is read once and decides, in both branches, whether vendor, office,
            ' client and item lookups use the restricted variants scoped by GL company.
            useRestrictByCompany = u.OverrideBlank(.rights.Pref("RestrictToGLCompany"), False, "")
            '$************************* rowbuffer, Header **********************************
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.rowBuffer Then
                .setFieldValue("Import", True)

                If useRestrictByCompany Then
                    ' The restricted lookup also takes the user key, so the company is resolved in
                    ' the context of the importing user.
                    glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                Else
                    glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)

                    ' When UseGLCompany is 1 and the entered GL company resolves to -1 (for
                    ' example a blank GLCompanyKey), the company is taken from the project on the
                    ' first row instead.
                    If u.OverrideBlank(.rights.Pref("UseGLCompany"), 0, "") = 1 Then
                        If glCompanyKey = -1 Then
                            glCompanyKey = f.getGLCompanyFromFirstRowProject(validation)
                        End If
                    End If
                End If
                ' Later checks in this branch test the local glCompanyKey, not the stored field,
                ' so both must stay in step.
                .setEntityKey("GLCompanyKey", glCompanyKey, False, "")
                ' Detail rows start their GL company scope from this copied value, and the project
                ' check compares the project's company against it.
                .setValueOnEveryDetailRow("HeaderGLCompanyKey", .getFieldValue("GLCompanyKey", 0))

                ' Restricted lookups run only when a positive company was resolved; with -1 or 0
                ' the unrestricted lookup is used even if restriction is on.
                If useRestrictByCompany And glCompanyKey > 0 Then
                    vendorKey = f.ValidVendorRestrict(.companyKey, .getFieldValue("VendorKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                Else
                    vendorKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"), 0, -1)
                End If
                .setEntityKey("VendorKey", vendorKey, False, "Vendor ID")

                ' The PO lookup on detail lines compares the PO vendor against this copied key.
                .setValueOnEveryDetailRow("VendorKey", .getFieldValue("VendorKey", 0))
                If useRestrictByCompany And glCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"), False, "")
                Else
                    .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1), False, "")
                End If

                If u.OverrideBlank(.rights.Pref("MultiCurrency"), 0, "") = 1 Then
                    currencyID = UCase(.getFieldValue("CurrencyID"))

                    If currencyID.Length > 0 Then
                        ' Result -1 or -3 records an error, and -2 clears the currency and sets
                        ' the rate to 1; any other result leaves the entered currency and rate
                        ' unchanged.
                        Select Case f.validCurrency(.companyKey, currencyID)
                            Case -1
                                .addRowError("Invalid currency")

                            Case -2
                                .setFieldValue("CurrencyID", "")
                                .setFieldValue("ExchangeRate", 1)

                            Case -3
                                .addRowError("You must have a bank account For this currency")

                        End Select
                    Else
                        ' With no currency entered, the rate is forced to 1.
                        .setFieldValue("ExchangeRate", 1)
                    End If
                End If
                ' This runs whether or not multi-currency is on, so a blank, zero or negative rate
                ' always ends as 1; for example "0" becomes 1.
                If .getFieldValue("ExchangeRate", 0.0) <= 0 Then .setFieldValue("ExchangeRate", 1)

                .validDate("InvoiceDate")
                .validDate("DateReceived")
                .validDate("PostingDate")
                .validBoolean(ACTION_POSTED, False)
                .validBoolean("OpeningTransaction", False)
                .validDate("DueDate")
                .validBoolean("VoucherType", False)
                ' validateData reads VoucherType on detail lines to exempt type 1 from the item
                ' requirement, so it must be copied before that runs.
                .setValueOnEveryDetailRow("VoucherType", .getFieldValue("VoucherType", 0))

                ' The AP account is resolved within the header's GL company, which may be -1 when
                ' none was found.
                .setEntityKey("APAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("APAccountKey"), GALTEVIO.Framework.GLAccountType.both, False, -1, .userKey, glCompanyKey), False, "")

                .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey"), -1), False, "")
                .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key"), -1), False, "")

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "")
                ' A positive project is copied to detail lines as ProjectKeyHeader and its
                ' currency is stored as PCurrencyID; with 0 or less neither happens.
                projectKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1, 0)
                .setEntityKey("ProjectKey", projectKey, False, "")
                If projectKey > 0 Then
                    .setValueOnEveryDetailRow("ProjectKeyHeader", projectKey)
                    row = f.GetProjectRow(projectKey)
                    PcurrencyID = u.OverrideBlank(row.Item("CurrencyID"), "")
                    .setFieldValue("PCurrencyID", PcurrencyID)
                End If
                .setEntityKey("ApprovedByKey", f.validUser(validation.companyKey, validation.getFieldValue("ApprovedByKey"), GALTEVIO.Framework.UserType.unspecified, -1, 0), False, "")
                ' A blank or unresolved approver falls back to the importing user.
                If validation.getFieldValue("ApprovedByKey", 0) = 0 Then validation.setFieldValue("ApprovedByKey", validation.userKey)

                .validBoolean(ACTION_APPROVED, False)
                'New Validations
                If .validNumber("TermsPercent", 0.0, False) Then
                    If .getFieldValue("TermsPercent", 0.0) < 0 Or .getFieldValue("TermsPercent", 0.0) > 100 Then
                        .addRowError("The value '" & .getFieldValue("TermsPercent", 0.0) & "' in field " & .getFriendlyFieldName("TermsPercent") & " is not valid. It must be between 0 and 100")

                    End If
                End If
                If .validNumber("TermDays", 0.0, False) Then
                    ' Only negative values are rejected here; zero passes.
                    If .getFieldValue("TermDays", 0) < 0 Then
                        .addRowError("The value '" & .getFieldValue("TermDays", 0) & "' in field " & .getFriendlyFieldName("TermDays") & " is not valid. It must be greater than 0")

                    End If
                End If
                If .validNumber("TermsNet", 0.0, False) Then
                    If .getFieldValue("TermsNet", 0) < 0 Then
                        .addRowError("The value '" & .getFieldValue("TermsNet", 0) & "' in field " & .getFriendlyFieldName("TermsNet") & " is not valid. It must be greater than 0")
                    End If
                End If
                .validNumber("SalesTax1Amount", 0.0, False)
                .validNumber("SalesTax2Amount", 0.0, False)
                ' The duplicate-tax error needs a positive first key, so two blank or zero keys
                ' are allowed.
                If .getFieldValue("SalesTaxKey", 0) > 0 And .getFieldValue("SalesTaxKey", 0) = .getFieldValue("SalesTax2Key", 0) Then
                    .addRowError("You must use 2 different sales taxes")
                End If
                ' Tax amounts are zeroed whenever the matching taxable flag is 0 or absent.
                If .getFieldValue("Taxable", 0) = 0 Then .setFieldValue("SalesTax1Amount", 0)
                If .getFieldValue("Taxable2", 0) = 0 Then .setFieldValue("SalesTax2Amount", 0)
                .validLength("Description", 500)

                .setEntityKey("PurchaseOrderTypeKey", f.validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey"), -1), False, "")
                '***********************end Header row *******************************************************************************

            Else 'Detail
                '$************************* rowbuffer, Detail **********************************
                .setFieldValue("Import", True)
                ' The line starts from the header's GL company copied in by the header branch.
                glCompanyKey = .getFieldValue("HeaderGLCompanyKey", 0)

                targetGLCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"), -1)
                ' A target equal to the header company counts as no target (-1). For example,
                ' header 5 with target 5 gives -1 and scope 5, while target 7 is stored and
                ' becomes the scope for office, client, item and expense lookups.
                If targetGLCompanyKey = glCompanyKey Then
                    targetGLCompanyKey = -1
                End If
                If targetGLCompanyKey > 0 Then glCompanyKey = targetGLCompanyKey
                .setEntityKey("TargetGLCompanyKey", targetGLCompanyKey, False, "")

                If useRestrictByCompany And glCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"), False, "")
                Else
                    .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1), False, "")
                End If
                .validNumber("Quantity", 0.0, False)
                .validNumber("UnitCost", 0.0, False)
                .validNumber("TotalCost", 0.0, False)
                .validNumber("Markup", 0.0, False)
                .validNumber("UnitRate", 0.0, False)
                .validNumber("GrossAmount", 0.0, False)
                .validNumber("BillableCost", 0.0, False)
                .validBoolean("Billable", False)
                .validBoolean("LastVoucher", False)
                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)
                .validNumber("SalesTax1Amount", 0.0, False)
                .validNumber("SalesTax2Amount", 0.0, False)
                If useRestrictByCompany And glCompanyKey > 0 Then
                    clientKey = f.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                Else
                    clientKey = f.ValidClient(.companyKey, .getFieldValue("ClientKey"), 0, -1)
                End If
                .setEntityKey("ClientKey", clientKey, False, "")

                Dim projectCheck As Long = 0

                ' A task given without a project falls back to the header's project when that
                ' column exists; otherwise the line's own project ID is resolved.
                If .getFieldValue("TaskKey").Length > 0 And .getFieldValue("ProjectKey").Length = 0 And .columnExists("ProjectKeyHeader") Then
                    projectCheck = CLng(.getFieldValue("ProjectKeyHeader"))
                Else
                    projectCheck = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1, 0)
                End If
                .setEntityKey("ProjectKey", projectCheck, False, "")
                If projectCheck > 0 Then
                    row = f.GetProjectRow(projectCheck)
                    PcurrencyID = u.OverrideNull(row.Item("CurrencyID"), "")
                    .setFieldValue("PCurrencyID", PcurrencyID)
                End If

                ' The project exchange rate is forced to 1 when it is not positive or when no
                ' project currency is known.
                If .getFieldValue("PExchangeRate", 0.0) <= 0 Or .getFieldValue("PCurrencyID").Length = 0 Then .setFieldValue("PExchangeRate", 1)
                ' A task can be resolved only within a valid project, so a task without one gives
                ' an error.
                If .getFieldValue("TaskKey").Length > 0 And projectCheck < 1 Then
                    .addRowError("The Task ID may not be validated without a valid project")
                Else
                    .setEntityKey("TaskKey", f.ValidTaskID(projectCheck, .getFieldValue("TaskKey"), -1), False, "")
                End If
                If useRestrictByCompany And glCompanyKey > 0 Then
                    .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.All, -1, glCompanyKey, 0, "transactions"), False, "")
                Else
                    .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.All, -1), False, "")
                End If
                .setEntityKey("ExpenseAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("ExpenseAccountKey"), GALTEVIO.Framework.GLAccountType.both, False, -1, .userKey, glCompanyKey), False, "")

                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "Class ID (Line)")
                .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1), False, "")
                .validDate("DateBilled")
                .validBoolean("WriteOff", False)
                .validNumber("AmountBilled", 0.0, False)
                .validLength("ShortDescription", 500)
                .validLength("UnitDesc", 30)

                ' Billing fields change only when WriteOff or DateBilled is supplied. WriteOff 1
                ' clears the invoice link and amount billed. Otherwise WriteOff becomes 0, and a
                ' billed date sets InvoiceLineKey to 0 with AmountBilled defaulting to
                ' BillableAmount, while no date clears both.
                If .getFieldValue("WriteOff").Length > 0 Or .getFieldValue("DateBilled").Length > 0 Then
                    If .getFieldValue("WriteOff", 0) = 1 Then
                        .setFieldValue("InvoiceLineKey", DBNull.Value)
                        .setFieldValue("AmountBilled", 0)
                    Else
                        .setFieldValue("WriteOff", 0)
                        If .getFieldValue("DateBilled").Length > 0 Then
                            .setFieldValue("InvoiceLineKey", 0)
                            If .getFieldValue("AmountBilled").Length <= 0 Then
                                .setFieldValue("AmountBilled", .getFieldValue("BillableAmount", 0.0))
                            End If
                        Else
                            .setFieldValue("InvoiceLineKey", DBNull.Value)
                            .setFieldValue("AmountBilled", 0)
                        End If
                    End If
                End If

                .setEntityKey("PurchaseOrderKey", f.validPurchaseOrder(.companyKey, .getFieldValue("PurchaseOrderKey"), -1, -1), False, "")
                ' A PO line number is required whenever a PO is given.
                If .getFieldValue("PurchaseOrderKey").Length > 0 Then
                    .required("PurchaseOrderLineNumber")
                End If
                .validNumber("PurchaseOrderLineNumber", 0.0, False)
                ' The PO line is looked up only for new detail rows (VoucherDetailKey 0 or less)
                ' that have a PO and no errors so far; parameters are cleared first because the
                ' sql object's parameter list is reused.
                If .getFieldValue("PurchaseOrderKey").Length > 0 And Not .rowErrorsExist And .getFieldValue("VoucherDetailKey", 0) <= 0 Then
                    sql.RemoveParameters(False)
                    sql.AddParameter("@PurchaseOrderKey", .getFieldValue("PurchaseOrderKey", 0), 0, 0)
                    sql.AddParameter("@LineNumber", .getFieldValue("PurchaseOrderLineNumber", 0), 0, 0)
                    sql.AddParameter("@AdjustmentNumber", .getFieldValue("PurchaseOrderAdjustmentNumber", 0), 0, 0)
                    ' Each date is passed only when it is non-empty and a valid date time;
                    ' otherwise DBNull is sent.
                    If .validDateTime(.getFieldValue("StartDate")) And .getFieldValue("StartDate").Length > 0 Then
                        sql.AddParameter("@DetailOrderDate", .getFieldValue("StartDate"), 0, 0)
                    Else
                        sql.AddParameter("@DetailOrderDate", DBNull.Value, 0, 0)
                    End If

                    If .validDateTime(.getFieldValue("EndDate")) And .getFieldValue("EndDate").Length > 0 Then
                        sql.AddParameter("@DetailOrderEndDate", .getFieldValue("EndDate"), 0, 0)
                    Else
                        sql.AddParameter("@DetailOrderEndDate", DBNull.Value, 0, 0)
                    End If
                    row = sql.ExecuteDataRow("sptPurchaseOrderDetailGetByLineNumber")
                    ' A found line is rejected on a vendor mismatch or when it is closed; only a
                    ' matching, open line supplies the defaults below.
                    If Not row Is Nothing Then
                        If u.OverrideNull(row.Item("VendorKey"), 0) <> .getFieldValue("VendorKey", 0) Then
                            .addRowError("The vendor for PO " & .getFriendlyFieldName("PurchaseOrderKey") & " does not match the vendor on this invoice")
                        ElseIf u.OverrideNull(row.Item("Closed"), 0) = 1 Then
                            .addRowError("The Purchase Order " & .getFriendlyFieldName("PurchaseOrderKey") & " and line number has already been closed.")
                        Else
                            .setFieldValue("PurchaseOrderDetailKey", u.OverrideNull(row.Item("PurchaseOrderDetailKey"), 0))
                            ' PO values fill project and task only when no project was resolved,
                            ' and fill item, class, office and department only when they are not
                            ' positive. Quantity, costs, markup, description and tax flags are
                            ' filled only when the import has no such column, so a column that is
                            ' present wins even when blank.
                            If Not projectCheck > 0 Then
                                .setFieldValue("ProjectKey", u.OverrideNull(row.Item("ProjectKey"), 0))
                                .setFieldValue("TaskKey", u.OverrideNull(row.Item("TaskKey"), 0))
                            End If
                            If Not .getFieldValue("ItemKey", 0) > 0 Then
                                .setFieldValue("ItemKey", u.OverrideNull(row.Item("ItemKey"), 0))
                            End If
                            If Not .getFieldValue("ClassKey", 0) > 0 Then
                                .setFieldValue("ClassKey", u.OverrideNull(row.Item("ClassKey"), 0))
                            End If
                            If Not .columnExists("ShortDescription") Then
                                .setFieldValue("ShortDescription", u.OverrideNull(row.Item("ShortDescription")))
                            End If
                            If Not .columnExists("Quantity") Then
                                .setFieldValue("Quantity", u.OverrideNull(row.Item("Quantity"), 0.0, 2))
                            End If
                            If Not .columnExists("UnitCost") Then
                                .setFieldValue("UnitCost", u.OverrideNull(row.Item("UnitCost"), 0.0, 2))
                            End If
                            ' UnitDescription is always overwritten from the PO line.
                            .setFieldValue("UnitDescription", u.OverrideNull(row.Item("UnitDescription")))
                            If Not .columnExists("TotalCost") Then
                                .setFieldValue("TotalCost", u.OverrideNull(row.Item("TotalCost"), 0.0, 2))
                            End If
                            If Not .columnExists("UnitRate") Then
                                .setFieldValue("UnitRate", u.OverrideNull(row.Item("UnitRate"), 0.0, 2))
                            End If
                            Dim r As DataRow = f.GetPreferenceRow(.companyKey)
                            If Not .columnExists("Markup") Then
                                .setFieldValue("Markup", u.OverrideNull(row.Item("Markup"), 0.0, 2))
                            End If
                            ' The PO's expense account is used only when the line has none, the PO
                            ' line has a positive one and the DefaultExpenseAccountFromItem
                            ' preference is 1.
                            If u.OverrideNull(.getFieldValue("ExpenseAccountKey"), 0) <= 0 And u.OverrideNull(row.Item("ExpenseAccountKey"), 0) > 0 And
                                u.OverrideNull(r("DefaultExpenseAccountFromItem"), 0) = 1 Then .setFieldValue("ExpenseAccountKey", u.OverrideNull(row.Item("ExpenseAccountKey"), 0))
                            If Not .columnExists("Taxable") Then
                                .setFieldValue("Taxable", u.OverrideNull(row.Item("Taxable"), 0))
                            End If
                            If Not .columnExists("Taxable2") Then
                                .setFieldValue("Taxable2", u.OverrideNull(row.Item("Taxable2"), 0))
                            End If
                            If Not .getFieldValue("OfficeKey", 0) > 0 Then
                                .setFieldValue("OfficeKey", u.OverrideNull(row.Item("OfficeKey"), 0))
                            End If
                            If Not .getFieldValue("DepartmentKey", 0) > 0 Then
                                .setFieldValue("DepartmentKey", u.OverrideNull(row.Item("DepartmentKey"), 0))
                            End If
                        End If
                    Else
                        ' No row came back, so the line number does not exist for this PO.
                        .addRowError(.getFriendlyFieldName("PurchaseOrderLineNumber") & " " & .getFieldValue("PurchaseOrderLineNumber", 0) & " does not exist for this purchase order.")
                    End If

                End If
                '-Project Verification-----------------------------------------------
                Dim projectKey2 As Long

                ' This check uses ProjectKey and TaskKey after any PO defaults have been applied.
                If .getFieldValue("ProjectKey", 0) > 0 Then
                    If .getFieldValue("TaskKey", 0) > 0 Then
                        ' A result of 0 or less means rejection: -2 and -3 are the completed-task
                        ' cases and every other value is reported as an invalid task, after which
                        ' TaskKey is cleared.
                        projectKey2 = f.ValidTaskPercentComplete("tVoucherDetail", .getFieldValue("VoucherDetailKey", 0), "", .getFieldValue("TaskKey", 0), .userKey, -1)
                        If projectKey2 <= 0 Then
                            Select Case projectKey2
                                Case -1
                                    .addRowError("The Task ID is invalid")
                                Case -2
                                    .addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
                                Case -3
                                    .addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                                Case Else
                                    .addRowError("The Task ID is invalid")
                            End Select
                            .setFieldValue("TaskKey", 0)
                        End If
                    End If
                    ' With UseGLCompany on, the project's company must match the header's or the
                    ' line's target. For example, header 5, no target (-1) and project company 7
                    ' gives an error. On a match, a blank office defaults from the project.
                    If CBool(u.convertBoolean(.rights.Pref("UseGLCompany"), False)) Then
                        row = f.GetProjectRow(.getFieldValue("ProjectKey", 0))
                        If Not row Is Nothing Then
                            Dim jGLCompany As Long = u.OverrideNull(row.Item("GLCompanyKey"), 0)
                            If jGLCompany <> .getFieldValue("HeaderGLCompanyKey", 0) And jGLCompany <> .getFieldValue("TargetGLCompanyKey", 0) Then
                                .addRowError("The Project is not created for the Company on the header or the target")
                            Else
                                If u.OverrideNull(.getFieldValue("OfficeKey"), 0) = 0 Then
                                    .setFieldValue("OfficeKey", u.OverrideNull(row.Item("OfficeKey"), 0))
                                End If
                            End If
                        End If
                    End If
                End If
                ' When fusion is 0, PTotalCost is computed from TotalCost with both exchange
                ' rates, and BillableCost is set from converted GrossAmount only for billable
                ' lines without a PO detail key; otherwise the supplied PTotalCost is only checked
                ' as a number.
                If .getFieldValue("fusion", 0) = 0 Then
                    Dim colSource As Double = .convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                    Dim totalgross As Double = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")
                    .setFieldValue("PTotalCost", colSource)
                    If .getFieldValue("PurchaseOrderDetailKey").Length = 0 And .getFieldValue("Billable") = 1 Then
                        .setFieldValue("BillableCost", totalgross)
                    End If
                Else
                    .validNumber("PTotalCost", 0.0, False)
                End If
            End If
            ' The result is True only when neither branch left any row error.
            Return Not .rowErrorsExist

        End With
    End Function

    ''' <summary>
    ''' Required fields depend on company preference flags, each read as 0 when null. Any exception
    ''' becomes both a logged error and a row error, and the method returns False.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        Try
            With validation
                ' The company and user keys are copied onto the instance before any checks run.
                Me.companyKey = validation.companyKey
                Me.userKey = validation.userKey
                Dim f As New GALTEVIO.Framework.Functions
                Dim row As DataRow = f.GetPreferenceRow(validation.companyKey)
                '$************************* Header buffer **********************************
                If validation.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.rowBuffer Then
                    validation.required("VendorKey")
                    validation.required("InvoiceNumber")
                    validation.required("InvoiceDate")
                    ' PostingDate is required only when the company posts to the GL.
                    If u.OverrideNull(row.Item("PostToGL"), 0) = 1 Then
                        validation.required("PostingDate")
                    End If
                    validation.required("DateReceived")
                    validation.required("DueDate")
                    If u.OverrideNull(row.Item("RequireClasses"), 0) = 1 Then
                        validation.required("ClassKey")
                    End If
                    If u.OverrideNull(row.Item("RequireGLAccounts"), 0) = 1 Then
                        validation.required("APAccountKey")
                    End If
                    If u.OverrideNull(row.Item("RequireGLCompany"), 0) = 1 Then
                        validation.required("GLCompanyKey")
                    End If
                Else
                    '$************************* Detail buffer **********************************
                    If u.OverrideNull(row.Item("RequireItems"), 0) = 1 Then
                        ' VoucherType comes from the header copy made in prepImport; type 1 lines
                        ' are exempt from the item requirement.
                        If Not (validation.getFieldValue("VoucherType", 0) = 1) Then validation.required("ItemKey")
                    End If

                    If u.OverrideNull(row.Item("RequireGLAccounts"), 0) = 1 Then
                        validation.required("ExpenseAccountKey")
                    End If
                    If u.OverrideNull(row.Item("RequireOffice"), 0) = 1 Then
                        validation.required("OfficeKey")
                    End If
                    If u.OverrideNull(row.Item("RequireDepartment"), 0) = 1 Then
                        validation.required("DepartmentKey")
                    End If
                    If u.OverrideNull(row.Item("RequireClasses"), 0) = 1 Then
                        validation.required("ClassKey")
                    End If
                    ' RequireTasks applies only to lines that have a positive project.
                    If validation.getFieldValue("ProjectKey", 0) > 0 Then
                        If CBool(u.convertBoolean(validation.rights.Pref("RequireTasks"), False)) Then validation.required("TaskKey")
                    End If
                End If

                Return Not validation.rowErrorsExist
            End With
        Catch ex As Exception
            ' The message is logged and also added as a row error, so the row is rejected instead
            ' of passing silently.
            appendError(ex.Message, "row", "", "")
            validation.addRowError(ex.Message)
            Return False
        End Try
    End Function

End Class
End Namespace
