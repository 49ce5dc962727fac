' Checks and normalizes imported credit card charge rows as the class's IValidation
' implementation, with separate logic for the header and the detail lines. prepImport branches on
' the validation's field scope: the header branch resolves the GL company, card account, buyer,
' vendor, taxes, office, class and project into keys, and checks card and user rights. The detail
' branch resolves item, expense account, office, class, department, project, task, vendor and
' voucher, and may call getMarkupForProject to recompute markup and amounts. Header values such as
' ParentGLCompanyKey, ExchangeRate and VoucherType are copied onto every detail row so the detail
' branch can compare or read them. validateData then adds required-field checks driven by
' preferences, and both methods return true only when no row errors were recorded.
Imports System.Web
Imports GALTEVIO.Framework
Imports MELVOTRO.ObjectMessage
Imports MELVOTRO.ObjectCriteria
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
    Partial Public Class CreditCard
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "Imports / Exports"

        ''' <summary>
        ''' Members carry explicit values 0 through 4, so any code that keeps or compares the number
        ''' depends on these values not being renumbered.
        ''' </summary>
        Public Enum DeliveryOption
            CC_PULL = 0
            CC_MANUAL = 1
            CC_V_PAYMENT = 2
            CC_V_CARD = 3
            CC_NONE = 4
        End Enum

#End Region


#Region "Public Methods"

        ''' <summary>
        ''' Resolves typed codes into entity keys and normalizes values on the current row, adding
        ''' row errors instead of throwing. It returns True only when the row has no errors
        ''' afterwards, so errors added earlier for the same row also cause False.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport

            Dim iKey As Long
            Dim ccGLCompanyKey As Long = 0
            Dim ccAccountKey As Long = 0
            Dim ccBoughtByKey As Long = 0
            Dim ccProjectKey As Long = 0
            Dim ccTaskKey As Long = 0
            ' Office, class and department start at -1, not 0. A blank field keeps -1, while a
            ' field that was filled in but matched nothing becomes 0. Later steps tell these two
            ' cases apart.
            Dim ccOfficeKey As Long = -1
            Dim ccClassKey As Long = -1
            Dim ccDeptKey As Long = -1
            Dim dataTable As DataRow
            Dim dataView As DataView
            Dim sql As String
            Dim bRestrict As Boolean = False
            Dim ccVendorKey As Long = 0
            Dim sErrMsg As String = ""
            Dim sCurrencyID As String = ""
            Dim projStatusRow As DataRow

            Dim ccValidation As GALTEVIO.Framework.Validation = validation
            Dim ccFunctions As New GALTEVIO.Framework.Functions

            ' Read once and reused: when set and a GL company key is positive, office, item and
            ' vendor lookups use their GL-company-restricted variants.
            bRestrict = u.convertBoolean(ccValidation.rights.Pref("RestrictToGLCompany"), False)

            ' Scope All means the header fields. Every other scope is treated as detail fields in
            ' the Else branch.
            If ccValidation.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.All Then
                ccGLCompanyKey = ccFunctions.ValidGLCompany(ccValidation.companyKey, ccValidation.getFieldValue("GLCompanyKey"), -1)
                ccValidation.setEntityKey("GLCompanyKey", ccGLCompanyKey)
                ' Pushes the header GL company onto each detail row. The detail branch's project
                ' GL company check reads this ParentGLCompanyKey.
                ccValidation.setValueOnEveryDetailRow("ParentGLCompanyKey", ccGLCompanyKey)

                ' The account is looked up as a credit card type account, scoped to the GL company
                ' resolved just above, so these two steps must stay in this order.
                ccAccountKey = ccFunctions.ValidGLAccount(ccValidation.companyKey, ccValidation.getFieldValue("APAccountKey"), GLAccountType.Credit_Card, False, -1, ccValidation.userKey, ccGLCompanyKey)
                ccValidation.setEntityKey("APAccountKey", ccAccountKey)

                ccBoughtByKey = ccFunctions.validUser(ccValidation.companyKey, ccValidation.getFieldValue("BoughtByKey"), UserType.All, -1, 0)
                ccValidation.setEntityKey("BoughtByKey", ccBoughtByKey)

                ' Vendor lookup by the typed ID. When nothing is found, the raw ID text is kept as
                ' the BoughtFrom name, so the row still shows what was entered.
                dataTable = ccFunctions.GetVendorByID(ccValidation.companyKey, ccValidation.getFieldValue("BoughtFromID"))
                If Not IsNothing(dataTable) Then
                    ccValidation.setEntityKey("BoughtFromKey", CLng(dataTable("CompanyKey")))
                    ccValidation.setFieldValue("BoughtFrom", dataTable("CompanyName"))
                Else
                    ccValidation.setFieldValue("BoughtFrom", ccValidation.getFieldValue("BoughtFromID"))
                End If

                ' Vendor, currency, exchange rate and card authorization are only handled when the
                ' card account resolved to a positive key.
                If ccAccountKey > 0 Then
                    'Determine the Vendor Key
                    d.RemoveParameters(False)
                    d.AddParameter("@GLAccountKey", ccAccountKey)
                    ' Reads the card's GL account to take its linked VendorKey, and also its
                    ' CurrencyID, but only when the MultiCurrency preference is on.
                    dataTable = d.ExecuteDataRow("sptGLAccountGet")
                    If Not (dataTable Is Nothing) Then
                        ccValidation.setEntityKey("VendorKey", u.OverrideNull(dataTable("VendorKey"), -1))

                        If u.convertBoolean(ccValidation.rights.Pref("MultiCurrency"), False) = True Then
                            ccValidation.setFieldValue("CurrencyID", u.OverrideNull(dataTable("CurrencyID"), ""))
                        End If
                    End If

                    'Get the exchange rate
                    If ccValidation.getFieldValue("ExchangeRate", 1.0#) <= 0.0# Or ccValidation.getFieldValue("CurrencyID").Length = 0 Then
                        ' A rate of zero or less, or no currency, forces the header rate to 1. For
                        ' example, a rate of 1.25 with an empty CurrencyID becomes 1. Or evaluates
                        ' both sides here, so getFieldValue("CurrencyID") is always called.
                        ccValidation.setFieldValue("ExchangeRate", 1)
                    Else
                        ccValidation.setValueOnEveryDetailRow("ExchangeRate", u.OverrideBlank(ccValidation.getFieldValue("ExchangeRate"), 1, ""))
                    End If

                    'Check if the credit card is authorized to the user
                    If ccBoughtByKey > 0 Then
                        ' The card is authorized for the buyer only if a tGLAccountUser row links
                        ' this account and this user. No row adds an error but does not stop the
                        ' remaining checks.
                        sql = "select * from tGLAccountUser (nolock) where GLAccountKey = " & ccAccountKey
                        sql = sql & " and UserKey = " & ccBoughtByKey
                        d.RemoveParameters(False)
                        dataView = d.ExecuteDataView(CommandType.Text, sql)
                        If Not d.Populated Then
                            ccValidation.addRowError("The user in Purchased By is not authorized to use the credit card")
                        End If

                        'Check if the user has rights to use someone else's credit card
                        If ccBoughtByKey <> ccValidation.userKey Then
                            ' Runs only when the buyer is not the current user. The union returns
                            ' a row if the user's security group holds the
                            ' purch_addothercreditcardcharge right, or if the user is an
                            ' administrator. Either one is enough to avoid the error.
                            sql = "select r.RightKey  "
                            sql &= " from  tUser u (nolock) "
                            sql &= " inner join tRightAssigned ra (nolock) on u.SecurityGroupKey = ra.EntityKey and ra.EntityType = 'Security Group' "
                            sql &= " inner join tRight r (nolock) on ra.RightKey = r.RightKey "
                            sql &= " where r.RightID = 'purch_addothercreditcardcharge' "
                            sql &= " and u.UserKey = " & ccValidation.userKey
                            sql &= " union all "
                            sql &= " select 1 as RightKey "
                            sql &= " from   tUser u (nolock) "
                            sql &= " where u.Administrator = 1 "
                            sql &= " and u.UserKey = " & ccValidation.userKey

                            d.RemoveParameters(False)
                            dataView = d.ExecuteDataView(CommandType.Text, sql)
                            If Not d.Populated Then
                                ccValidation.addRowError("You have no rights to enter credit card charges for other people")
                            End If
                        End If
                    End If
                End If

                'Check the sales taxes
                ccValidation.setEntityKey("SalesTaxKey", ccFunctions.ValidSalesTax(ccValidation.companyKey, ccValidation.getFieldValue("SalesTaxKey"), -1))
                ' Both tax slots are resolved before the duplicate check below, which compares
                ' their field values.
                ccValidation.setEntityKey("SalesTax2Key", ccFunctions.ValidSalesTax(ccValidation.companyKey, ccValidation.getFieldValue("SalesTax2Key"), -1))

                'Did the user use the same tax twice?
                If ccValidation.getFieldValue("SalesTaxKey", 0) > 0 And ccValidation.getFieldValue("SalesTaxKey", 0) = ccValidation.getFieldValue("SalesTax2Key", 0) Then
                    ' Only raised when the first tax key is positive and the second equals it, so
                    ' two empty slots do not trigger it.
                    ccValidation.addRowError("You must use 2 different sales taxes")
                End If

                ' Same rule as ExchangeRate, applied to the project-side rate, but the result is
                ' not copied to the detail rows.
                If ccValidation.getFieldValue("PExchangeRate", 1.0#) <= 0.0# Or ccValidation.getFieldValue("PCurrencyID").Length = 0 Then
                    ccValidation.setFieldValue("PExchangeRate", 1)
                End If

                'Get the class
                iKey = ccFunctions.ValidClassID(ccValidation.companyKey, ccValidation.getFieldValue("ClassKey"), -1)
                ' Class key example: a match with key 7 gives 7; text that matches nothing gives
                ' 0; a blank field leaves -1.
                If iKey > 0 Then
                    ccClassKey = iKey
                ElseIf ccValidation.getFieldValue("ClassKey").Length > 0 Then
                    ccClassKey = 0
                End If

                'Get the office
                'Check for valid office
                If bRestrict And (ccGLCompanyKey > 0) Then
                    ' With RestrictToGLCompany on and a positive header GL company, the office
                    ' must belong to that GL company.
                    iKey = ccFunctions.ValidOfficeRestrict(ccValidation.companyKey, ccValidation.getFieldValue("OfficeKey"), -1, ccGLCompanyKey)
                Else
                    iKey = ccFunctions.ValidOffice(ccValidation.companyKey, ccValidation.getFieldValue("OfficeKey"), -1)
                End If

                If iKey > 0 Then
                    ccOfficeKey = iKey
                ElseIf ccValidation.getFieldValue("OfficeKey").Length > 0 Then
                    ccOfficeKey = 0
                End If

                'Get the projectID
                ccProjectKey = ccFunctions.ValidProjectNumber(ccValidation.companyKey, ccValidation.getFieldValue("ProjectKey"), -1)
                ccValidation.setEntityKey("ProjectKey", ccProjectKey)
                If ccProjectKey > 0 Then
                    ' When the project row is found, its office and class replace the values
                    ' resolved above. This is why ClassKey and OfficeKey are only stored after
                    ' this block.
                    dataTable = ccFunctions.GetProjectRow(ccProjectKey)
                    If Not dataTable Is Nothing Then
                        'Check that the GL companies are the same as the project
                        If u.convertBoolean(ccValidation.rights.Pref("UseGLCompany"), False) Then
                            ' With UseGLCompany on, the project's GL company (-1 when the project
                            ' has none) must equal the header GL company resolved earlier in this
                            ' branch.
                            Dim lProjGL As Long = u.OverrideNull(dataTable("GLCompanyKey"), -1)
                            If Not (lProjGL = ccGLCompanyKey) Then
                                ccValidation.addRowError("The GL Company does not match the GL Company of the Project.")
                            End If

                        End If

                        'Use the office from the project
                        ccOfficeKey = u.OverrideNull(dataTable("OfficeKey"), ccOfficeKey)

                        'Use the class from the project
                        ccClassKey = u.OverrideNull(dataTable("ClassKey"), ccClassKey)
                    End If
                End If

                ccValidation.setEntityKey("ClassKey", ccClassKey)
                ccValidation.setEntityKey("OfficeKey", ccOfficeKey)

                'Validate the approver
                iKey = ccFunctions.validUser(ccValidation.companyKey, ccValidation.getFieldValue("ApprovedByKey"), UserType.All, -1, 0)
                ' If no valid approver is given, the importing user becomes the approver.
                If iKey <= 0 Then
                    iKey = ccValidation.userKey
                End If
                ccValidation.setEntityKey("ApprovedByKey", iKey)

                ' Normalized to a boolean first, so the test below sees a usable value. An
                ' approved row is also marked with approvePost = 1.
                ccValidation.validBoolean(ACTION_APPROVED, False)
                If ccValidation.getFieldValue(ACTION_APPROVED) Then
                    ccValidation.setFieldValue("approvePost", 1)
                End If

                ccValidation.validLength("Description", 2000)

                ccValidation.validLength("Comment", 2000)

                ccValidation.validNumber("GrossAmount")

                ccValidation.validBoolean("Billable", False)

                ccValidation.validBoolean("VoucherType", False)
                ' VoucherType is copied onto each detail row. The detail branch uses it to detect
                ' credit memos.
                ccValidation.setValueOnEveryDetailRow("VoucherType", ccValidation.getFieldValue("VoucherType"))

                ccValidation.validDate("InvoiceDate")

                ccValidation.validDate("PostingDate")

                ccValidation.validBoolean("OpeningTransaction", False)

                ccValidation.validNumber("TotalCost")
                ccValidation.validNumber("Markup")
                ccValidation.validLength("InvoiceNumber", 50)


                ' Both amounts are converted with the header and project exchange rates.
                ' ExchangeRate and PExchangeRate were already forced to 1 above when invalid, so
                ' the conversion never sees a rate of zero or less from this path.
                Dim dTotalCost As Double = ccValidation.convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                Dim dGrossAmount As Double = ccValidation.convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")

                ' The converted gross amount becomes BillableCost. For detail rows,
                ' getMarkupForProject may overwrite BillableCost later.
                ccValidation.setFieldValue("PTotalCost", dTotalCost)
                ccValidation.setFieldValue("BillableCost", dGrossAmount)

            Else '//////// Detail fields

                ' Detail branch: each line is validated on its own, using header values copied
                ' down earlier such as ParentGLCompanyKey and VoucherType.
                ccValidation.validBoolean("Billable", False)

                ccValidation.setEntityKey("ClientKey", ccFunctions.ValidClient(ccValidation.companyKey, ccValidation.getFieldValue("ClientKey"), ClientStatus.Regular))

                ccValidation.validNumber("Exclude1099")

                ccValidation.validNumber("GrossAmount")

                ccValidation.validBoolean("MarkupFromProject", False)

                ccValidation.validNumber("Quantity")

                ccValidation.validNumber("TotalCost")

                ccValidation.validNumber("UnitCost")

                ccValidation.validNumber("UnitRate")

                ' The line's own target GL company replaces ccGLCompanyKey here. It then drives
                ' the restricted item, office and vendor lookups for this line.
                ccGLCompanyKey = ccFunctions.ValidGLCompany(ccValidation.companyKey, ccValidation.getFieldValue("TargetGLCompanyKey"), -1)
                ccValidation.setEntityKey("TargetGLCompanyKey", ccGLCompanyKey)

                If bRestrict And (ccGLCompanyKey > 0) Then
                    iKey = ccFunctions.ValidItemRestrict(ccValidation.companyKey, ccValidation.getFieldValue("ItemKey"), ItemType.All, -1, ccGLCompanyKey)
                Else
                    iKey = ccFunctions.ValidItem(ccValidation.companyKey, ccValidation.getFieldValue("ItemKey"), ItemType.All, -1)
                End If
                ccValidation.setEntityKey("ItemKey", iKey)


                Dim ccExpenseAcctKey As Long

                '// validate the expense account
                ccExpenseAcctKey = ccFunctions.ValidGLAccount(ccValidation.companyKey, ccValidation.getFieldValue("ExpenseAccountKey"), GLAccountType.None, False, -1, ccValidation.userKey)
                ' When no expense account resolves from the field, the item's ExpenseAccountKey is
                ' used, or 0 if the item row is not found.
                If ccExpenseAcctKey <= 0 Then
                    'get it off the item
                    dataTable = ccFunctions.GetItemRow(u.OverrideBlank(ccValidation.getFieldValue("ItemKey"), 0, ""))
                    If Not dataTable Is Nothing Then
                        ccExpenseAcctKey = u.OverrideNull(dataTable("ExpenseAccountKey"), 0)
                    End If
                End If

                ccValidation.setEntityKey("ExpenseAccountKey", ccExpenseAcctKey)

                ccValidation.validLength("ShortDescription", 2000)

                ' An empty description is filled with the item's standard description, but only
                ' when a positive ItemKey is present.
                If ccValidation.getFieldValue("ShortDescription") = [String].Empty Then
                    'If no description was entered, then use the default one based on the item key
                    If u.OverrideBlank(ccValidation.getFieldValue("ItemKey"), 0, "") > 0 Then
                        ccValidation.setFieldValue("ShortDescription", ccFunctions.GetItemStandardDescription(CLng(ccValidation.getFieldValue("ItemKey"))))
                    End If
                End If

                'Get the office
                If bRestrict And (ccGLCompanyKey > 0) Then
                    iKey = ccFunctions.ValidOfficeRestrict(ccValidation.companyKey, ccValidation.getFieldValue("OfficeKey"), -1, ccGLCompanyKey)
                Else
                    iKey = ccFunctions.ValidOffice(ccValidation.companyKey, ccValidation.getFieldValue("OfficeKey"), -1)
                End If
                ' Same three-way office rule as in the header: a found key, 0 for unmatched text,
                ' or -1 when blank.
                If iKey > 0 Then
                    ccOfficeKey = iKey
                ElseIf ccValidation.getFieldValue("OfficeKey").Length > 0 Then
                    ccOfficeKey = 0
                End If

                iKey = ccFunctions.ValidClassID(ccValidation.companyKey, ccValidation.getFieldValue("ClassKey"), -1)
                If iKey > 0 Then
                    ccClassKey = iKey
                ElseIf ccValidation.getFieldValue("ClassKey").Length > 0 Then
                    ccClassKey = 0
                End If

                'Check for valid department
                iKey = ccFunctions.ValidDepartment(ccValidation.companyKey, ccValidation.getFieldValue("DepartmentKey"), -1)
                ' Unlike office and class, an unmatched department is not turned into 0. Blank and
                ' unmatched input both keep -1.
                If iKey > 0 Then
                    ccDeptKey = iKey
                End If

                ccProjectKey = ccFunctions.ValidProjectNumber(ccValidation.companyKey, ccValidation.getFieldValue("ProjectKey"), -1)
                ccValidation.setEntityKey("ProjectKey", ccProjectKey)

                If ccProjectKey > 0 Then

                    ' The task can only be checked against a resolved project, so a line without a
                    ' project never gets a TaskKey set here.
                    ccTaskKey = ccFunctions.ValidTaskID(ccProjectKey, ccValidation.getFieldValue("TaskKey"), -1)
                    ccValidation.setEntityKey("TaskKey", ccTaskKey)

                    '// validate pct complete
                    If ccTaskKey > 0 Then
                        ' Negative or zero return codes map to messages: -1 invalid task, -2 task
                        ' complete and the user lacks the right to charge it, -3 previous task
                        ' complete. Any other non-positive code is reported as an invalid task.
                        Dim iPctKey As Long = ccFunctions.ValidTaskPercentComplete("tVoucherDetail", 0, "", ccTaskKey, ccValidation.userKey)
                        If iPctKey <= 0 Then
                            Select Case iPctKey
                                Case -1
                                    ccValidation.addRowError("The Task ID is invalid")
                                Case -2
                                    ccValidation.addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
                                Case -3
                                    ccValidation.addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                                Case Else
                                    ccValidation.addRowError("The Task ID is invalid")
                            End Select
                        End If
                    End If

                    dataTable = ccFunctions.GetProjectRow(ccProjectKey)
                    If Not dataTable Is Nothing Then
                        'Use the office from the project
                        ccOfficeKey = u.OverrideNull(dataTable("OfficeKey"), ccOfficeKey)

                        'Use the class from the project
                        ccClassKey = u.OverrideNull(dataTable("ClassKey"), ccClassKey)

                        ' The project's currency becomes the line's PCurrencyID, so project-side
                        ' amounts follow the project's currency.
                        sCurrencyID = u.OverrideNull(dataTable("CurrencyID"), "")

                        ccValidation.setFieldValue("PCurrencyID", sCurrencyID)

                        ' When MarkupFromProject is set, markup, unit rate, gross and billable
                        ' amounts are recomputed from the project's markup source. This overwrites
                        ' the amounts the line was imported with.
                        If ccValidation.getFieldValue("MarkupFromProject") Then
                            getMarkupForProject(dataTable, validation, u.OverrideBlank(ccValidation.getFieldValue("ItemKey"), 0, ""), u.OverrideBlank(ccValidation.getFieldValue("TaskKey"), 0, ""))
                        End If

                        'Check that the GL companies are the same as the project
                        If u.OverrideBlank(ccValidation.getFieldValue("ParentGLCompanyKey"), -1, "") <> u.OverrideBlank(dataTable("GLCompanyKey"), -1, "") Then
                            If u.OverrideBlank(ccValidation.getFieldValue("TargetGLCompanyKey"), -1, "") <> u.OverrideBlank(dataTable("GLCompanyKey"), -1, "") Then
                                ccValidation.addRowError("The GL Company on the project does not match the headers GL Company")
                            End If
                        End If

                        'Check that the project status allows for expenses to be added to the project
                        projStatusRow = ccFunctions.GetProjectStatusRow(u.OverrideNull(dataTable("ProjectStatusKey"), 0))
                        If Not IsNothing(projStatusRow) Then
                            If u.OverrideBlank(projStatusRow("ExpenseActive"), 1, "") = 0 Then
                                ccValidation.addRowError("The Project Status on the selected project does not allow Expenses to be added")
                            End If
                        End If
                    End If
                End If

                ' Stored only now, after any project overrides, so the project's office and class
                ' win over the line's own values.
                ccValidation.setEntityKey("OfficeKey", ccOfficeKey)
                ccValidation.setEntityKey("ClassKey", ccClassKey)
                ccValidation.setEntityKey("DepartmentKey", ccDeptKey)

                If bRestrict And (ccGLCompanyKey > 0) Then
                    ccVendorKey = ccFunctions.ValidVendorRestrict(ccValidation.companyKey, ccValidation.getFieldValue("VendorKey"), VendorStatus.All, -1, ccGLCompanyKey, ccValidation.userKey)
                Else
                    ccVendorKey = ccFunctions.ValidVendor(ccValidation.companyKey, ccValidation.getFieldValue("VendorKey"), VendorStatus.All, -1)
                End If
                ccValidation.setEntityKey("VendorKey", ccVendorKey)

                '//// we will be finding the voucher key given voucher ID and vendor 
                '//// or the voucher number if it's an original voucher that is 
                ' being billed to multiple invoices

                Dim ccVoucherKeyBeingPaid As Long

                ' The voucher is first looked up by key for the vendor. If that gives a negative
                ' result, it is looked up again by voucher number, and that result is stored with
                ' the extra VoucherKey2 argument.
                ccVoucherKeyBeingPaid = ccFunctions.ValidVoucher(ccValidation.companyKey, ccValidation.getFieldValue("VendorKey", 0), ccValidation.getFieldValue("VoucherKey", 0), -1)
                If ccVoucherKeyBeingPaid < 0 Then
                    ccVoucherKeyBeingPaid = ccFunctions.ValidVoucher(ccValidation.companyKey, ccValidation.getFieldValue("VendorKey", 0), ccValidation.getFieldValue("VoucherNumber"), -1)
                    ccValidation.setEntityKey("VoucherKeyBeingPaid", ccVoucherKeyBeingPaid, , "VoucherKey2")
                Else
                    ccValidation.setEntityKey("VoucherKeyBeingPaid", ccVoucherKeyBeingPaid)
                End If

                ccValidation.validBoolean("Taxable", False)
                ' Tax amounts are zeroed unless the matching Taxable flag normalizes to "1". The
                ' number check then runs on the possibly zeroed value.
                If ccValidation.getFieldValue("Taxable") <> "1" Then
                    ccValidation.setFieldValue("SalesTax1Amount", 0)
                End If
                ccValidation.validNumber("SalesTax1Amount")

                ccValidation.validBoolean("Taxable2", False)
                If ccValidation.getFieldValue("Taxable2") <> "1" Then
                    ccValidation.setFieldValue("SalesTax2Amount", 0)
                End If
                ccValidation.validNumber("SalesTax2Amount")

                ' If either tax applies, RecalcAmounts is set to 0.
                If ccValidation.getFieldValue("Taxable") = "1" Or ccValidation.getFieldValue("Taxable2") = "1" Then
                    ccValidation.setFieldValue("RecalcAmounts", 0)
                End If

                ' These rules apply only to lines that do not pay an existing voucher. Credit memo
                ' lines get their gross amount, billable flag, project and task cleared. Other
                ' lines must have an item or task when the RequireItems or RequireTasks preference
                ' is on.
                If u.OverrideBlank(ccValidation.getFieldValue("VoucherKeyBeingPaid"), 0, "") <= 0 Then
                    If ccValidation.getFieldValue("VoucherType") <> GALTEVIO.Framework.VoucherType.Credit_Memo Then
                        If u.convertBoolean(ccValidation.rights.Pref("RequireItems"), False) Then
                            ccValidation.required("ItemKey")
                        End If
                        If u.convertBoolean(ccValidation.rights.Pref("RequireTasks"), False) Then
                            ccValidation.required("TaskKey")
                        End If
                    Else
                        ccValidation.setFieldValue("GrossAmount", 0)
                        ccValidation.setFieldValue("Billable", False)
                        ccValidation.setFieldValue("ProjectKey", 0)
                        ccValidation.setFieldValue("TaskKey", 0)
                    End If
                End If

            End If

            ' The result reflects every row error recorded so far, not only errors from this call.
            Return Not ccValidation.rowErrorsExist
        End Function

        ''' <summary>
        ''' Adds required-field checks after the values have been normalized. The checks for header
        ''' and for detail scope differ, and several are skipped when VoucherKeyBeingPaid holds a
        ''' positive key.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

            Dim ccValidation As GALTEVIO.Framework.Validation = validation

            If ccValidation.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.All Then '\\ header fields

                ' The card account, the buyer and the invoice date are always required on the
                ' header, whatever the preferences say.
                ccValidation.required("APAccountKey")

                ccValidation.required("BoughtByKey")
                ccValidation.required("InvoiceDate")

                ' GL company, class and office on the header are required only by preference, and
                ' only when no voucher is being paid.
                If u.OverrideBlank(ccValidation.getFieldValue("VoucherKeyBeingPaid"), 0, "") <= 0 Then

                    If u.convertBoolean(ccValidation.rights.Pref("RequireGLCompany"), False) Then
                        ccValidation.required("GLCompanyKey")
                    End If

                    If u.convertBoolean(ccValidation.rights.Pref("RequireClasses"), False) Then
                        ccValidation.required("ClassKey")
                    End If

                    If u.convertBoolean(ccValidation.rights.Pref("RequireOfficeOnHeaders"), False) Then
                        ccValidation.required("OfficeKey")
                    End If

                End If

            Else '\\ detail fields

                ' TotalCost is required on every detail line. The class, expense account, office
                ' and department checks below apply only to lines not paying a voucher.
                ccValidation.required("TotalCost")
                If u.OverrideBlank(ccValidation.getFieldValue("VoucherKeyBeingPaid"), 0, "") <= 0 Then

                    If u.convertBoolean(ccValidation.rights.Pref("RequireClasses"), False) Then
                        ccValidation.required("ClassKey")
                    End If

                    If u.convertBoolean(ccValidation.rights.Pref("RequireGLAccounts"), False) Then
                        ccValidation.required("ExpenseAccountKey")
                    End If

                    If u.convertBoolean(ccValidation.rights.Pref("RequireOffice"), False) Then
                        ccValidation.required("OfficeKey")
                    End If

                    If u.convertBoolean(ccValidation.rights.Pref("RequireDepartment"), False) Then
                        ccValidation.required("DepartmentKey")
                    End If
                End If

            End If

            Return Not ccValidation.rowErrorsExist
        End Function

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Sets the line's Markup from the source named by the project's GetMarkupFromName, passed
        ''' with "Client" as the fallback argument. It then recomputes UnitRate, BillableCost and
        ''' GrossAmount from that markup and marks the line billable. A source name that matches no
        ''' case leaves the markup at 0.
        ''' </summary>
        Private Function getMarkupForProject(ByVal projectRow As DataRow, ByRef validation As GALTEVIO.Framework.Validation, ByVal itemKey As Long, ByVal taskKey As Long) As ASObject
            Dim result As New ASObject
            Dim sql As String
            Dim dataRow As DataRow
            Dim dMarkup As Double = 0
            Dim sMarkupFrom As String = u.OverrideNull(projectRow("GetMarkupFromName"), "Client")

            Select Case sMarkupFrom
                Case "Client"
                    ' A project with no client key gets a markup of 0 without a query.
                    If u.OverrideBlank(projectRow("ClientKey")) = 0 Then
                        dMarkup = 0
                    Else
                        sql = "SELECT ItemMarkup from tCompany (nolock) WHERE CompanyKey = " & u.OverrideBlank(projectRow("ClientKey"))
                        dataRow = d.ExecuteDataRow(CommandType.Text, sql)
                        If Not dataRow Is Nothing Then
                            ' The markup is read from the client's company row. If no row comes
                            ' back, the markup stays 0.
                            dMarkup = u.OverrideNull(dataRow("ItemMarkup"), 0.0#, 2)
                        End If
                    End If

                Case "Project"
                    dMarkup = u.OverrideNull(projectRow("ItemMarkup"), 0.0#, 2)

                Case "Item"
                    ' Item markup comes from the itemKey passed in by the caller, not from the
                    ' line's field value.
                    sql = "SELECT Markup from tItem (nolock) WHERE ItemKey = " & itemKey.ToString
                    dataRow = d.ExecuteDataRow(CommandType.Text, sql)
                    If Not IsNothing(dataRow) Then
                        dMarkup = u.OverrideNull(dataRow("Markup"), 0.0#, 2)
                    End If

                Case "Item Rate Sheet"
                    ' The rate sheet markup needs a tItemRateSheetDetail row for both the
                    ' project's rate sheet and this item. With no such row, the markup stays 0.
                    Dim irsKey As Long = projectRow("ItemRateSheetKey")
                    sql = "SELECT Markup from tItemRateSheetDetail (nolock) WHERE ItemRateSheetKey = " & irsKey.ToString
                    sql = sql & " AND ItemKey = " & itemKey.ToString
                    dataRow = d.ExecuteDataRow(CommandType.Text, sql)
                    If Not IsNothing(dataRow) Then
                        dMarkup = u.OverrideNull(dataRow("Markup"), 0.0#, 2)
                    End If

                Case "Task"
                    ' Task markup is read from the taskKey passed in by the caller. If no task row
                    ' comes back, the markup stays 0.
                    sql = "SELECT Markup from tTask (nolock) WHERE TaskKey = " & taskKey.ToString
                    dataRow = d.ExecuteDataRow(CommandType.Text, sql)
                    If Not IsNothing(dataRow) Then
                        dMarkup = u.OverrideNull(dataRow("Markup"), 0.0#, 2)
                    End If

            End Select

            With validation
                .setFieldValue("Markup", dMarkup)
                Dim dUnitCost As Double = u.OverrideBlank(.getFieldValue("UnitCost"), 0.0#, "", 2)
                ' The markup is a percentage. For example, a unit cost of 10 with a markup of 25
                ' gives a unit rate of 10 × 1.25 = 12.5, rounded to 4 places.
                Dim dUnitRate As Double = Math.Round(dUnitCost * (1 + dMarkup / 100), 4)
                .setFieldValue("UnitRate", dUnitRate)
                Dim dQty As Double = u.OverrideBlank(.getFieldValue("Quantity"), 0.0#, "", 2)
                ' Continuing the example, a quantity of 3 gives 3 × 12.5 = 37.5, rounded to cents.
                ' That total becomes both BillableCost and GrossAmount.
                Dim dTotal As Double = Math.Round(dQty * dUnitRate, 2)
                .setFieldValue("BillableCost", dTotal)
                .setFieldValue("GrossAmount", dTotal)
                ' The line is forced to billable whenever markup is recomputed, even if Billable
                ' was imported as false.
                .setFieldValue("Billable", 1)
            End With

            Return result

        End Function
#End Region

    End Class
End Namespace
