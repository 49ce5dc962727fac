' Validates imported vendor invoice rows and handles approval status requests for the Voucher
' class. prepImport must run on the header before the detail rows. The header pass copies GL
' company, vendor, voucher type and project onto every detail row, and the detail pass and
' validateData read those copied values back. validateData then checks required fields, using
' company preferences for the header and session settings for the lines. changeStatus,
' submitForApproval and approve each write a status through sptVoucherUpdateStatus on the shared
' data object d, clearing its parameters before every call.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.QueryStringParser
Imports GALTEVIO.Support
Imports com.TheSilentGroup.Fluorine
Imports System.Net.Mail
Imports Rp = GALTEVIO.ReportFramework
Imports nsoftware.IPWorksSSL
Imports System.ComponentModel


Namespace Purchasing
    Partial Public Class Voucher
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region " Public Methods "

        ''' <summary>
        ''' Normalises one record depending on the field scope. The header pass resolves IDs into
        ''' keys and pushes shared values down to the lines. The detail pass resolves line entities,
        ''' fills gaps from a matching purchase order line and computes project-currency amounts.
        ''' The result is the negation of rowErrorsExist at the end, so any error added during
        ''' either pass yields False.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim headerGLCompanyKey As Long = 0
            Dim targetGLCompanyKey As Long = 0
            Dim validRestrict As Boolean = False
            Dim clientGLCompanyKey As Long = 0
            Dim apKey As Long = 0
            Dim val As Validation = validation
            Dim functions As New GALTEVIO.Framework.Functions
            Dim sCurrencyID As String = ""
            Dim pCurrencyID As String = ""
            Dim row As DataRow

            ' When RestrictToGLCompany is on, the restricted lookup variants are used below, which
            ' also filter by GL company and user.
            validRestrict = val.s.RestrictToGLCompany

            ' ***** HEADER FIELD VALIDATIONS ************************
            If val.fieldScope = Validation.ValidationFieldScope.header Then
                val.setFieldValue("Import", True)
                If validRestrict Then
                    ' The GL company is resolved first because the vendor, office and AP account
                    ' lookups below are scoped by the key it produces.
                    headerGLCompanyKey = functions.ValidGLCompanyRestrict(val.companyKey, val.getFieldValue("GLCompanyKey"), val.userKey)
                Else
                    headerGLCompanyKey = functions.ValidGLCompany(val.companyKey, val.getFieldValue("GLCompanyKey"))
                End If
                val.setEntityKey("GLCompanyKey", headerGLCompanyKey, False)

                ' The restricted lookup applies only when restriction is on and a positive GL
                ' company was found. For example, if restriction is on but the company resolves to
                ' 0, ValidVendor is called without a company scope.
                If validRestrict And headerGLCompanyKey > 0 Then
                    apKey = functions.ValidVendorRestrict(val.companyKey, val.getFieldValue("VendorKey"), , , headerGLCompanyKey, val.userKey)
                Else
                    apKey = functions.ValidVendor(val.companyKey, val.getFieldValue("VendorKey"))
                End If
                val.setEntityKey("VendorKey", apKey, False)

                If validRestrict And headerGLCompanyKey > 0 Then
                    val.setEntityKey("OfficeKey", functions.ValidOfficeRestrict(val.companyKey, val.getFieldValue("OfficeKey"), , headerGLCompanyKey), False)
                Else
                    val.setEntityKey("OfficeKey", functions.ValidOffice(val.companyKey, val.getFieldValue("OfficeKey")), False)
                End If

                ' Currency is checked only when the session MultiCurrency value is 1, and the ID
                ' is upper-cased first. Code -1 or -3 adds a row error, and -2 blanks the currency
                ' and forces rate 1. Any other return leaves both fields as imported, and a blank
                ' currency sets the rate to 1.
                If val.s.Session("MultiCurrency") = 1 Then
                    sCurrencyID = UCase(val.getFieldValue("CurrencyID"))
                    If sCurrencyID.Length > 0 Then
                        Select Case functions.validCurrency(val.companyKey, sCurrencyID)
                            Case -1
                                val.addRowError("Invalid currency")
                            Case -2
                                val.setFieldValue("CurrencyID", "")
                                val.setFieldValue("ExchangeRate", 1)
                            Case -3
                                val.addRowError("You must have a bank account for this currency")
                        End Select
                    Else
                        val.setFieldValue("ExchangeRate", 1)
                    End If
                End If
                ' This guard runs whether or not multi-currency is on. A missing rate defaults to
                ' 1.0, and a zero or negative rate such as -0.5 is replaced with 1, so later
                ' conversions never divide by or multiply with a non-positive rate.
                If val.getFieldValue("ExchangeRate", 1.0) <= 0 Then
                    val.setFieldValue("ExchangeRate", 1)
                End If

                val.validDate("InvoiceDate")
                val.validDate("DateReceived")
                val.validDate("PostingDate")
                val.validBoolean("Posted", False)
                val.validBoolean("OpeningTransaction", False)
                val.validDate("DueDate")
                val.validNumber("VoucherType", 0)
                ' VoucherType is copied to every line because validateData reads it at detail
                ' scope, where lines of type 1 are exempt from the item requirement.
                val.setValueOnEveryDetailRow("VoucherType", val.getFieldValue("VoucherType", 0))

                ' The AP account must resolve as a Balance-type GL account within the header GL
                ' company.
                val.setEntityKey("APAccountKey", functions.ValidGLAccount(val.companyKey, val.getFieldValue("APAccountKey"), GLAccountType.Balance, False, , val.userKey, headerGLCompanyKey), False)

                val.setEntityKey("SalesTaxKey", functions.ValidSalesTax(val.companyKey, val.getFieldValue("SalesTaxKey")), False)
                val.setEntityKey("SalesTax2Key", functions.ValidSalesTax(val.companyKey, val.getFieldValue("SalesTax2Key")), False)

                val.setEntityKey("ClassKey", functions.ValidClassID(val.companyKey, val.getFieldValue("ClassKey")), False)

                Dim projectKeys As Long
                projectKeys = functions.ValidProjectNumber(val.companyKey, val.getFieldValue("ProjectKey"))
                val.setEntityKey("ProjectKey", projectKeys, False)

                ' The project's currency is kept as PCurrencyID so line amounts can later be
                ' expressed in project currency. The row is read without a null check, so this
                ' depends on GetProjectRow finding the project for a positive key.
                If projectKeys > 0 Then
                    row = functions.GetProjectRow(projectKeys)

                    pCurrencyID = OverrideBlank(row.Item("CurrencyID"), "")
                    val.setFieldValue("PCurrencyID", pCurrencyID)
                End If

                ' When the approver lookup yields 0, or the field is blank, the importing user
                ' becomes the approver.
                val.setEntityKey("ApprovedByKey", functions.validUser(val.companyKey, val.getFieldValue("ApprovedByKey"), , , False), False)
                If val.getFieldValue("ApprovedByKey", 0) = 0 Then
                    val.setFieldValue("ApprovedByKey", val.userKey)
                End If
                val.validBoolean("Approved", False)

                ' Each range check runs only when validNumber reports a number, so a non-numeric
                ' value produces one error rather than two. TermsPercent must lie between 0 and
                ' 100 inclusive.
                If val.validNumber("TermsPercent", 0) Then
                    If val.getFieldValue("TermsPercent", 0.0) < 0 Or val.getFieldValue("TermsPercent", 0.0) > 100 Then
                        val.addRowError("The value '" & val.getFieldValue("TermsPercent", 0.0) & "' in field " & val.getFriendlyFieldName("TermsPercent") & " is not valid. It must be between 0 and 100")
                    End If
                End If
                ' Only negative values are rejected here, so a TermDays or TermsNet of 0 passes.
                If val.validNumber("TermDays", 0) Then
                    If val.getFieldValue("TermDays", 0) < 0 Then
                        val.addRowError("The value '" & val.getFieldValue("TermDays", 0) & "' in field " & val.getFriendlyFieldName("TermDays") & " is not valid. It must be greater than 0")
                    End If
                End If
                If val.validNumber("TermsNet", 0) Then
                    If val.getFieldValue("TermsNet", 0) < 0 Then
                        val.addRowError("The value '" & val.getFieldValue("TermsNet", 0) & "' in field " & val.getFriendlyFieldName("TermsNet") & " is not valid. It must be greater than 0")
                    End If
                End If

                val.validNumber("SalesTax1Amount", 0)
                val.validNumber("SalesTax2Amount", 0)

                ' Two tax slots holding the same positive key are rejected. Both being 0, meaning
                ' no tax, is allowed.
                If val.getFieldValue("SalesTaxKey", 0) > 0 And val.getFieldValue("SalesTaxKey", 0) = val.getFieldValue("SalesTax2Key", 0) Then
                    val.addRowError("You must use 2 different sales taxes")
                End If

                ' A missing or zero Taxable flag wipes the imported tax amount, so amounts cannot
                ' survive on a non-taxable invoice.
                If val.getFieldValue("Taxable", 0) = 0 Then
                    val.setFieldValue("SalesTax1Amount", 0)
                End If
                If val.getFieldValue("Taxable2", 0) = 0 Then
                    val.setFieldValue("SalesTax2Amount", 0)
                End If
                val.validLength("Description", 500)

                ' The detail pass reads HeaderGLCompanyKey and VendorKey back from each line, for
                ' GL scoping, project company checks and purchase order vendor matching.
                ' ProjectKeyHeader is copied only when a project resolved.
                val.setValueOnEveryDetailRow("HeaderGLCompanyKey", val.getFieldValue("GLCompanyKey", 0))
                val.setValueOnEveryDetailRow("VendorKey", val.getFieldValue("VendorKey", 0))

                If projectKeys > 0 Then
                    val.setValueOnEveryDetailRow("ProjectKeyHeader", projectKeys)
                End If
                ' ***** FOR EACH ROW ************************************
            Else

                val.setFieldValue("Import", True)
                ' The line's GL scope starts from the value copied from the header. A target equal
                ' to the header becomes -1, so only a different positive target overrides it. With
                ' header 5, a target of 5 keeps scope 5, while a target of 7 switches scope to 7.
                headerGLCompanyKey = val.getFieldValue("HeaderGLCompanyKey", 0)
                targetGLCompanyKey = functions.ValidGLCompany(val.companyKey, val.getFieldValue("TargetGLCompanyKey"))
                If targetGLCompanyKey = headerGLCompanyKey Then targetGLCompanyKey = -1
                If targetGLCompanyKey > 0 Then
                    headerGLCompanyKey = targetGLCompanyKey
                End If
                val.setEntityKey("TargetGLCompanyKey", targetGLCompanyKey, False)

                If validRestrict And headerGLCompanyKey > 0 Then
                    val.setEntityKey("OfficeKey", functions.ValidOfficeRestrict(val.companyKey, val.getFieldValue("OfficeKey"), , headerGLCompanyKey), False)
                Else
                    val.setEntityKey("OfficeKey", functions.ValidOffice(val.companyKey, val.getFieldValue("OfficeKey")), False)
                End If

                val.validNumber("Quantity", 0)
                val.validNumber("UnitCost", 0)
                val.validNumber("TotalCost", 0)
                val.validNumber("Markup", 0)
                val.validNumber("UnitRate", 0)
                val.validNumber("GrossAmount", 0)
                val.validNumber("BillableCost", 0)

                ' For lines not tied to a purchase order, a missing BillableCost defaults to the
                ' gross amount. For example, gross 120 with billable 0 gives billable 120. Any
                ' exception in the comparison leaves BillableCost unchanged.
                Try
                    If val.getFieldValue("PurchaseOrderKey") = 0 And val.getFieldValue("GrossAmount", 0.0) <> 0 And val.getFieldValue("BillableCost", 0.0) = 0 Then val.setFieldValue("BillableCost", val.getFieldValue("GrossAmount", 0.0))
                Catch ex As Exception
                End Try

                val.validBoolean("Billable", False)
                val.validBoolean("Taxable", False)
                val.validBoolean("Taxable2", False)
                val.validNumber("SalesTax1Amount", 0)
                val.validNumber("SalesTax2Amount", 0)

                ' Client, item and office lookups use the effective GL company, which is the
                ' target company when one overrides the header.
                If validRestrict And headerGLCompanyKey > 0 Then
                    clientGLCompanyKey = functions.ValidClientRestrict(val.companyKey, val.getFieldValue("ClientKey"), , , headerGLCompanyKey, val.userKey)
                Else
                    clientGLCompanyKey = functions.ValidClient(val.companyKey, val.getFieldValue("ClientKey"))
                End If
                val.setEntityKey("ClientKey", clientGLCompanyKey, False)

                Dim projectKeys As Long = 0
                ' When the file has a TaskKey column but no ProjectKey column, the header project
                ' copied in the header pass is used so that the task can still be resolved.
                If val.columnExists("TaskKey") And Not val.columnExists("ProjectKey") And val.columnExists("ProjectKeyHeader") Then
                    projectKeys = val.getFieldValue("ProjectKeyHeader")
                Else
                    projectKeys = functions.ValidProjectNumber(val.companyKey, val.getFieldValue("ProjectKey"))
                End If
                val.setEntityKey("ProjectKey", projectKeys, False)

                If projectKeys > 0 Then
                    row = functions.GetProjectRow(projectKeys)
                    pCurrencyID = OverrideNull(row.Item("CurrencyID"), "")
                    val.setFieldValue("PCurrencyID", pCurrencyID)
                End If

                ' The project rate is reset to 1 when it is non-positive or when the project has
                ' no currency, so the conversion below does not apply a stray rate.
                If val.getFieldValue("PExchangeRate", 1.0) <= 0 Or val.getFieldValue("PCurrencyID").Length = 0 Then
                    val.setFieldValue("PExchangeRate", 1)
                End If

                ' A TaskKey column with no resolved project is an error. Otherwise the task is
                ' resolved against projectKeys, which is 0 when the file has no TaskKey column.
                If val.columnExists("TaskKey") And projectKeys < 1 Then
                    val.addRowError("The Task ID may not be validated without a valid project")
                Else
                    val.setEntityKey("TaskKey", functions.ValidTaskID(projectKeys, val.getFieldValue("TaskKey")), False)
                End If

                If validRestrict And headerGLCompanyKey > 0 Then
                    val.setEntityKey("ItemKey", functions.ValidItemRestrict(val.companyKey, val.getFieldValue("ItemKey"), , , headerGLCompanyKey), False)
                Else
                    val.setEntityKey("ItemKey", functions.ValidItem(val.companyKey, val.getFieldValue("ItemKey")), False)
                End If

                val.setEntityKey("ExpenseAccountKey", functions.ValidGLAccount(val.companyKey, val.getFieldValue("ExpenseAccountKey"), GLAccountType.Balance, False, , val.userKey, headerGLCompanyKey), False)

                val.setEntityKey("ClassKey", functions.ValidClassID(val.companyKey, val.getFieldValue("ClassKey")), False)
                val.setEntityKey("DepartmentKey", functions.ValidDepartment(val.companyKey, val.getFieldValue("DepartmentKey")), False)

                val.validDate("DateBilled")
                val.validBoolean("WriteOff", False)
                val.validNumber("AmountBilled", 0)
                val.validLength("ShortDescription", 500)
                val.validLength("UnitDesc", 30)

                ' A written-off line can never be billed, so its invoice link and billed amount
                ' are cleared. Otherwise WriteOff is forced to 0. A DateBilled column marks the
                ' line as billed with InvoiceLineKey 0, and when no AmountBilled column exists the
                ' billed amount is taken from BillableAmount.
                If val.getFieldValue("WriteOff", 0) = 1 Then
                    val.setFieldValue("InvoiceLineKey", DBNull.Value)
                    val.setFieldValue("AmountBilled", 0)
                Else
                    val.setFieldValue("WriteOff", 0)
                    If val.columnExists("DateBilled") Then
                        val.setFieldValue("InvoiceLineKey", 0)
                        If Not val.columnExists("AmountBilled") Then val.setFieldValue("AmountBilled", val.getFieldValue("BillableAmount", 0.0))
                    Else
                        val.setFieldValue("InvoiceLineKey", DBNull.Value)
                        val.setFieldValue("AmountBilled", 0)
                    End If
                End If
                val.setEntityKey("PurchaseOrderKey", functions.validPurchaseOrder(val.companyKey, val.getFieldValue("PurchaseOrderKey")), False)
                ' A PurchaseOrderLineNumber becomes required whenever the file carries a
                ' PurchaseOrderKey column, because the purchase order line is looked up by that
                ' number.
                If val.columnExists("PurchaseOrderKey") Then
                    val.required("PurchaseOrderLineNumber")
                End If
                val.validNumber("PurchaseOrderLineNumber", 0)
                ' The purchase order line lookup runs only when the row is still error-free. Start
                ' and end dates are passed only when they are non-empty and parse as dates;
                ' otherwise DBNull is sent.
                If val.columnExists("PurchaseOrderKey") And Not val.rowErrorsExist Then
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderKey", val.getFieldValue("PurchaseOrderKey", 0))
                    d.AddParameter("@LineNumber", val.getFieldValue("PurchaseOrderLineNumber", 0))
                    d.AddParameter("@AdjustmentNumber", val.getFieldValue("PurchaseOrderAdjustmentNumber", 0))
                    If val.validDateTime(val.getFieldValue("StartDate")) And val.getFieldValue("StartDate").Length > 0 Then
                        d.AddParameter("@DetailOrderDate", val.getFieldValue("StartDate"))
                    Else
                        d.AddParameter("@DetailOrderDate", DBNull.Value)
                    End If
                    If val.validDateTime(val.getFieldValue("EndDate")) And val.getFieldValue("EndDate").Length > 0 Then
                        d.AddParameter("@DetailOrderEndDate", val.getFieldValue("EndDate"))
                    Else
                        d.AddParameter("@DetailOrderEndDate", DBNull.Value)
                    End If

                    row = d.ExecuteDataRow("sptPurchaseOrderDetailGetByLineNumber")
                    If row IsNot Nothing Then

                        ' A purchase order line for a different vendor than the invoice header is
                        ' an error, and none of its defaults are copied.
                        If OverrideNull(row.Item("VendorKey"), 0) <> val.getFieldValue("VendorKey", 0) Then
                            val.addRowError("The vendor for PO " + val.getFriendlyFieldName("PurchaseOrderKey") + " does not match the vendor on this invoice")
                        Else

                            ' After a vendor match, the line's detail key is stored and blanks are
                            ' filled from the purchase order line. Project and task are copied
                            ' only when this line had no project. Item, class, office and
                            ' department are copied when they are 0 or less, and quantity and cost
                            ' fields only when the import has no such column, so imported values
                            ' always win.
                            val.setFieldValue("PurchaseOrderDetailKey", OverrideNull(row.Item("PurchaseOrderDetailKey"), 0))

                            ' ***** PROJECT GATE
                            If projectKeys <= 0 Then
                                val.setFieldValue("ProjectKey", OverrideNull(row.Item("ProjectKey"), 0))
                                val.setFieldValue("TaskKey", OverrideNull(row.Item("TaskKey"), 0))
                            End If
                            If val.getFieldValue("ItemKey", 0) <= 0 Then val.setFieldValue("ItemKey", OverrideNull(row.Item("ItemKey"), 0))

                            ' ***** CLASSES GATE
                            If val.getFieldValue("ClassKey", 0) <= 0 Then val.setFieldValue("ClassKey", OverrideNull(row.Item("ClassKey"), 0))

                            If Not val.columnExists("ShortDescription") Then val.setFieldValue("ShortDescription", OverrideNull(row.Item("ShortDescription")))
                            If Not val.columnExists("Quantity") Then val.setFieldValue("Quantity", OverrideNull(row.Item("Quantity"), 0, 2))
                            If Not val.columnExists("UnitCost") Then val.setFieldValue("UnitCost", OverrideNull(row.Item("UnitCost"), 0, 2))
                            val.setFieldValue("UnitDescription", OverrideNull(row.Item("UnitDescription")))

                            If Not val.columnExists("TotalCost") Then val.setFieldValue("TotalCost", OverrideNull(row.Item("TotalCost"), 0, 2))
                            If Not val.columnExists("UnitRate") Then val.setFieldValue("UnitRate", OverrideNull(row.Item("UnitRate"), 0, 2))

                            ' The expense account is copied from the purchase order line only when
                            ' the line has none, the purchase order line has one, and the company
                            ' preference DefaultExpenseAccountFromItem is 1.
                            Dim pdrow As DataRow = functions.GetPreferenceRow(val.companyKey)

                            ' *** MARKUP GATE
                            If Not val.columnExists("Markup") Then val.setFieldValue("Markup", OverrideNull(row.Item("Markup"), 0, 2))

                            If OverrideNull(val.getFieldValue("ExpenseAccountKey"), 0) <= 0 And OverrideNull(row.Item("ExpenseAccountKey"), 0) > 0 And OverrideNull(pdrow.Item("DefaultExpenseAccountFromItem"), 0) = 1 Then val.setFieldValue("ExpenseAccountKey", OverrideNull(row.Item("ExpenseAccountKey"), 0))

                            If Not val.columnExists("Taxable") Then val.setFieldValue("Taxable", OverrideNull(row.Item("Taxable"), 0))
                            If Not val.columnExists("Taxable2") Then val.setFieldValue("Taxable2", OverrideNull(row.Item("Taxable2"), 0))

                            If val.getFieldValue("OfficeKey", 0) <= 0 Then val.setFieldValue("OfficeKey", OverrideNull(row.Item("OfficeKey"), 0))
                            If val.getFieldValue("DepartmentKey", 0) <= 0 Then val.setFieldValue("DepartmentKey", OverrideNull(row.Item("DepartmentKey"), 0))
                        End If
                    Else
                        ' A purchase order with no matching line number is an error that shows the
                        ' line number given.
                        val.addRowError(val.getFriendlyFieldName("PurchaseOrderLineNumber") & " " & val.getFieldValue("PurchaseOrderLineNumber", 0) & " does not exist for this purchase order.")
                    End If
                End If

                If val.getFieldValue("ProjectKey", 0) > 0 Then
                    If val.getFieldValue("TaskKey", 0) > 0 Then
                        ' Each line that has both a project and a task is checked against the
                        ' task's completion state. A result of 0 or less adds the matching message
                        ' and clears TaskKey, with -3 and -2 covering completed tasks and any
                        ' other value reporting an invalid task.
                        Dim taskValidationResult As Long = functions.ValidTaskPercentComplete("tVoucherDetail", val.getFieldValue("VoucherDetailKey", 0), "", val.getFieldValue("TaskKey", 0), val.userKey)
                        If taskValidationResult <= 0 Then
                            Select Case taskValidationResult
                                Case -3
                                    val.addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                                Case -2
                                    val.addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
                                Case -1
                                    val.addRowError("The Task ID is invalid")
                                Case Else
                                    val.addRowError("The Task ID is invalid")
                            End Select
                            val.setFieldValue("TaskKey", 0)
                        End If
                    End If
                    ' With GL companies in use, the project must belong to the header company
                    ' (HeaderGLCompanyKey, not the target). When it matches, a blank office is
                    ' filled from the project.
                    If val.s.UseGLCompanies Then
                        row = functions.GetProjectRow(val.getFieldValue("ProjectKey", 0))
                        If row IsNot Nothing Then
                            Dim glCompanyKey As Long
                            glCompanyKey = OverrideNull(row("GLCompanyKey"), 0)
                            If glCompanyKey <> val.getFieldValue("HeaderGLCompanyKey", 0) Then
                                val.addRowError("The Project is not created for the Company on the header of the Invoice.")
                            Else
                                If OverrideNull(val.getFieldValue("OfficeKey"), 0) = 0 Then val.setFieldValue("OfficeKey", OverrideNull(row("OfficeKey"), 0))
                            End If
                        End If
                    End If
                End If
                ' Amounts are converted using the ExchangeRate and PExchangeRate fields, which the
                ' guards above keep positive. The converted total is stored as PTotalCost.
                Dim totalCost As Double = val.convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                Dim grossAmount As Double = val.convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")
                val.setFieldValue("PTotalCost", totalCost)

                ' ***** GROSS AMOUNT GATE
                If val.getFieldValue("PurchaseOrderDetailKey").Length = 0 Then
                    ' BillableCost is replaced with the converted gross only when no purchase
                    ' order detail key was set, so lines matched to a purchase order keep their
                    ' billable value.
                    val.setFieldValue("BillableCost", grossAmount)
                End If
            End If

            Return Not val.rowErrorsExist
        End Function

        ''' <summary>
        ''' Checks required fields after prepImport has filled defaults. It copies the company and
        ''' user keys into instance fields first. Any exception is logged through appendError, added
        ''' as a row error, and makes the method return False.
        ''' </summary>
        Public Overloads Function validateData(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            Try
                Dim val As Validation = validation
                companyKey = val.companyKey
                userKey = val.userKey
                Dim functions As New Functions
                Dim pdrow As DataRow = functions.GetPreferenceRow(val.companyKey)

                If val.fieldScope = Validation.ValidationFieldScope.header Then
                    'required fields by module key
                    val.required("VendorKey") ' * Module Dependent *
                    val.required("InvoiceNumber")
                    val.required("InvoiceDate")
                    ' At header scope, PostingDate is required only when the PostToGL preference
                    ' is 1, and ClassKey only when the RequireClasses preference is 1.
                    If OverrideNull(pdrow.Item("PostToGL"), 0) = 1 Then
                        val.required("PostingDate")
                    End If
                    val.required("DateReceived")
                    val.required("DueDate")
                    If OverrideNull(pdrow.Item("RequireClasses"), 0) = 1 Then
                        val.required("ClassKey") ' * Module Dependent *
                    End If
                    If val.s.RequireGLAccounts Then
                        val.required("APAccountKey")
                    End If
                Else
                    If val.s.RequireItems Then
                        ' Lines whose VoucherType, copied from the header, equals 1 skip the item
                        ' requirement even when items are required.
                        If val.getFieldValue("VoucherType", 0) <> 1 Then
                            val.required("ItemKey")
                        End If
                    End If
                    If val.s.RequireGLAccounts Then
                        val.required("ExpenseAccountKey")
                    End If
                    If val.s.RequireOffices Then
                        val.required("OfficeKey")
                    End If
                    If val.s.RequireDepartments Then
                        val.required("DepartmentKey")
                    End If
                    If val.s.RequireClasses Then
                        val.required("ClassKey")
                    End If
                    ' A task is demanded only on lines that carry a project, because tasks are
                    ' resolved per project.
                    If val.getFieldValue("ProjectKey", 0) > 0 Then
                        If val.s.RequireTasks Then
                            val.required("TaskKey")
                        End If
                    End If
                End If
                Return Not val.rowErrorsExist
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
                validation.addRowError(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sets a voucher's status from either Status or Action. An explicit non-zero Status wins.
        ''' Otherwise Action "approve", in any letter case, gives 4 and any other non-empty action
        ''' gives 3. With Status blank and Action "Approve", 4 is written; with neither value, an
        ''' error is returned and nothing is updated.
        ''' </summary>
        Function changeStatus(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True) Then Return response
            Dim voucherKey As Long = parms.Item("VoucherKey")
            Dim comments As String = parms.Item("Comments")
            Dim status As Long = OverrideBlank(parms.Item("Status"), 0, "")
            Dim action As String = OverrideBlank(parms.Item("Action")).ToLower()

            If status = 0 And action.Length > 0 Then
                If action = "approve" Then
                    status = 4
                Else
                    status = 3
                End If
            End If

            If status = 0 Then
                appendError("No Action Specified")
                Return response
            End If

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, status)
            ' The approval date is today's short date string whichever status is written, and
            ' comments go through DBValue.
            d.AddParameter("@ApprovedDate", Now.ToShortDateString())
            d.AddParameter("@ApprovalComments", DBValue(comments))
            d.ExecNonQuery("sptVoucherUpdateStatus")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets status 2 for a voucher, clearing the approval date and comments, and may email the
        ''' current approver. The approver is read from the voucher before the update, and if no
        ''' voucher row is found the key stays 0.
        ''' </summary>
        Function submitForApproval(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True) Then Return response

            Dim functions As New Functions
            Dim user As New DBSession
            user.Load("user", userKey)

            ' Set the incoming values.
            Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0, "")

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", voucherKey)
            Dim row As DataRow
            Dim currentApprovedBy As Long
            row = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
            If Not IsNothing(row) Then
                currentApprovedBy = OverrideNull(row.Item("ApprovedByKey"), 0)
            End If
            Dim currentApprovedByEmail As String = ""
            row = functions.GetUserRow(currentApprovedBy)
            If Not IsNothing(row) Then
                currentApprovedByEmail = OverrideNull(row.Item("Email"), "")
            End If

            Dim currentUserEmail As String = ""
            row = functions.GetUserRow(userKey)
            If Not IsNothing(row) Then
                currentUserEmail = OverrideNull(row.Item("Email"), "")
            End If

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, 2)
            d.AddParameter("@ApprovedDate", DBNull.Value)
            d.AddParameter("@ApprovalComments", "")
            d.ExecNonQuery("sptVoucherUpdateStatus")

            Dim status As Integer = 2

            ' Mail goes out only when the VendorInvoiceApproverNotification preference is 1 and
            ' the approver has an email that differs from the submitter's. The submitter is the
            ' sender, and the body comes from a page link built with the user, voucher and company
            ' keys and Action=1. Nothing is sent when GetBodyFromPage returns False.
            If OverrideBlank(functions.GetPreference(Me.companyKey, "VendorInvoiceApproverNotification"), 0, "") = 1 Then
                Dim smtp As New GALTEVIO.Framework.SMTP(Me.companyKey)
                If currentApprovedByEmail.Length > 0 Then
                    If currentApprovedByEmail <> currentUserEmail Then
                        With smtp
                            If .GetBodyFromPage(user.CompanyKey, "purchasing", BuildLink("email-voucher.aspx", "UserKey=" & user.UserKey & "&VoucherKey=" & voucherKey & "&CompanyKey=" & user.CompanyKey & "&Action=1")) Then
                                .Subject = "A vendor invoice has been sent to you for your approval"
                                .AddTo(OverrideNull(currentApprovedByEmail))
                                .From = currentUserEmail
                                .SendMail()
                            End If
                        End With
                    End If
                End If
            End If
            ' The response returns the new status 2 and empty comments so the caller can refresh
            ' its copy.
            data.Add("status", status)
            data.Add("ApprovalComments", "")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes status 4 with today's date and the approver's comments, then re-reads the voucher
        ''' to get its invoice number and VendorID for the event log. For example, invoice "A12"
        ''' with comments "ok" logs "Vendor invoice A12 was approved with comments: ok". The event
        ''' is logged even when the voucher row is not found, with blank values.
        ''' </summary>
        Function approve(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True) Then Return response

            Dim functions As New Functions
            Dim user As New DBSession
            user.Load("user", userKey)

            ' Set the incoming values.
            Dim voucherKey As Long = OverrideBlank(parms.Item("VoucherKey"), 0, "")
            Dim approvalComments As String = OverrideBlank(parms.Item("ApprovalComments"), "")
            Dim invoiceNumber As String = ""
            Dim vendorKey As String = ""
            Dim comments As String = ""

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, 4)
            d.AddParameter("@ApprovedDate", Now.ToShortDateString())
            d.AddParameter("@ApprovalComments", approvalComments)
            d.ExecNonQuery("sptVoucherUpdateStatus")

            Dim status As Integer = 4


            d.RemoveParameters()
            d.AddParameter("@VoucherKey", voucherKey)
            Dim row As DataRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
            If Not IsNothing(row) Then
                invoiceNumber = OverrideNull(row.Item("InvoiceNumber"), "")
                vendorKey = OverrideNull(row.Item("VendorID"), "")
            End If

            If approvalComments.Length > 0 Then
                comments = "Vendor invoice " & invoiceNumber & " was approved with comments: " & approvalComments
            Else
                comments = "Vendor invoice " & invoiceNumber & " was approved."
            End If
            functions.LogEvent(user, "Vendor Invoice", voucherKey, "Approved", , comments, invoiceNumber, vendorKey)

            data.Add("status", status)
            data.Add("ApprovalComments", "")
            Return setResponse()
        End Function

#End Region

    End Class
End Namespace
