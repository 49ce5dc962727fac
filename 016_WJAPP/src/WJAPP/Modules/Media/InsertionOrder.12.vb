' Validates and prepares imported insertion orders one row at a time, through the framework
' Validation object whose fieldScope says whether the row is a header or a detail line. prepImport
' turns imported identifiers into entity keys, fills defaults from the vendor, project,
' preferences and approver, and copies resolved header values onto every detail row. validateData
' then marks fields as required, based on company preferences and settings. Detail preparation
' reads HeaderGLCompanyKey, DefaultProjectKey and ExchangeRate, which only the header pass writes
' with setValueOnEveryDetailRow, so header preparation has to run first. Both methods return True
' only when the Validation object reports no row errors.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Media

    Partial Public Class InsertionOrder
        Inherits RemoteObjectHandler
        Implements IValidation

#Region " Validation "

        ''' <summary>
        ''' Resolves and defaults header or detail fields in place on the Validation object, adding
        ''' row errors instead of throwing, and returns True when no row errors exist afterwards.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            ' Several locals are reused: lngGLCompanyKey also holds the currency lookup result and
            ' the display-mode and bill-at codes, lngOfficeKey holds the vendor key, and
            ' lngClientKey holds the project key.
            Dim intCounter As Long = 0, lngOfficeKey As Long = 0, lngClientKey As Long = 0, lngGLCompanyKey As Long = 0, strCurrencyID As String = "", lngAddressKey As Long = 0
            Dim blnRestrictToGLCompany As Boolean = False, lngFieldSetKey As Long = 0
            ' In the shown code, tempitem is used only to look up the vendor's default address.
            Dim tempitem As New BroadcastOrder
            Dim drTmp As DataRow, lngAppUserKey As Long = 0, decTotalOrderAmount As Decimal = 0.0, decApproverLimit As Decimal = 0.0, lngDefaultApproverKey As Long = 0, strPCurrencyID As String = "", lngApprover As Long = 0
            Dim drRequest As DataRow, drProject As DataRow, dblExchRate As Double = 0.0
            With validation
                ' The RestrictToGLCompany setting is read once and decides between restricted and
                ' unrestricted lookups for the header GL company and vendor, and for the detail
                ' item and office.
                blnRestrictToGLCompany = .s.RestrictToGLCompany

                If validation.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly Then ' header level
                    ' Validate Fields
                    intCounter = validPurchaseOrder(validation.companyKey, validation.getFieldValue("PurchaseOrderKey"), 1)
                    If intCounter > 0 Then validation.addRowError("This Order Number has already been used")

                    If blnRestrictToGLCompany Then
                        ' The restricted lookup also passes the importing user's key, so the
                        ' result depends on which GL companies that user may use.
                        lngGLCompanyKey = ValidGLCompanyRestrict(validation.companyKey, validation.getFieldValue("GLCompanyKey"), validation.userKey)
                    Else
                        lngGLCompanyKey = ValidGLCompany(validation.companyKey, validation.getFieldValue("GLCompanyKey"))
                    End If
                    validation.setEntityKey("GLCompanyKey", lngGLCompanyKey)
                    validation.setEntityKey("CompanyMediaKey", ValidCompanyMedia(validation.companyKey, 1, validation.getFieldValue("VendorKey"), validation.getFieldValue("CompanyMediaKey")), False, "Publication")
                    ' The vendor lookup is restricted only when the setting is on and a GL company
                    ' actually resolved to a positive key; otherwise any vendor of the company is
                    ' accepted.
                    If blnRestrictToGLCompany And lngGLCompanyKey > 0 Then
                        lngOfficeKey = ValidVendorRestrict(validation.companyKey, validation.getFieldValue("VendorKey"), 0, -1, lngGLCompanyKey, validation.userKey)
                    Else
                        lngOfficeKey = ValidVendor(validation.companyKey, validation.getFieldValue("VendorKey"))
                    End If
                    validation.setEntityKey("VendorKey", lngOfficeKey)
                    ' Whenever the vendor has a default address that can be read, its seven
                    ' address fields overwrite whatever address values the import supplied.
                    If lngOfficeKey > 0 Then
                        drTmp = GetCompanyRow(lngOfficeKey)
                        lngAddressKey = OverrideBlank(drTmp("DefaultAddressKey"), 0)
                        If lngAddressKey > 0 Then
                            drTmp = tempitem.getAddressByAddressKey(lngAddressKey)
                            If Not IsNothing(drTmp) Then
                                validation.setFieldValue("Address1", OverrideNull(drTmp("Address1")))
                                validation.setFieldValue("Address2", OverrideNull(drTmp("Address2")))
                                validation.setFieldValue("Address3", OverrideNull(drTmp("Address3")))
                                validation.setFieldValue("City", OverrideNull(drTmp("City")))
                                validation.setFieldValue("State", OverrideNull(drTmp("State")))
                                validation.setFieldValue("PostalCode", OverrideNull(drTmp("PostalCode")))
                                validation.setFieldValue("Country", OverrideNull(drTmp("Country")))
                            End If
                        End If
                    End If
                    ' see if we are in a multiple currency system
                    If convertBoolean(.rights.Pref("MultiCurrency"), False) = True Then
                        ' The currency ID is uppercased before lookup, so "usd" and "USD" resolve
                        ' alike. An empty ID skips the lookup and forces the exchange rate to 1.
                        strCurrencyID = UCase(.getFieldValue("CurrencyID"))
                        If strCurrencyID.Length > 0 Then
                            lngGLCompanyKey = validCurrency(validation.companyKey, strCurrencyID)
                            ' Only the negative results change anything: -3 adds a bank-account
                            ' error, -2 clears the currency and sets the rate to 1, and -1 adds an
                            ' invalid-currency error. Any other value leaves the fields as
                            ' imported.
                            Select Case lngGLCompanyKey
                                Case Is = -3
                                    validation.addRowError("You must have a bank account for this currency")
                                Case Is = -2
                                    validation.setFieldValue("CurrencyID", "")
                                    validation.setFieldValue("ExchangeRate", 1)
                                Case Is = -1
                                    validation.addRowError("Invalid currency")
                            End Select
                        Else
                            validation.setFieldValue("ExchangeRate", 1)
                        End If
                    End If
                    ' A zero or negative rate is replaced by 1, so the detail conversions below
                    ' never work with a non-positive rate. This also applies when multi-currency
                    ' is off.
                    If .getFieldValue("ExchangeRate", 1R) <= 0 Then validation.setFieldValue("ExchangeRate", 1)
                    dblExchRate = .getFieldValue("ExchangeRate", 1, 6)
                    ' The header rate is copied to every detail line, and detail preparation uses
                    ' it as the ExchangeRate in convertLineAmount.
                    validation.setValueOnEveryDetailRow("ExchangeRate", dblExchRate)

                    validation.setEntityKey("PurchaseOrderTypeKey", validPurchaseOrderType(validation.companyKey, validation.getFieldValue("PurchaseOrderTypeKey")))

                    lngClientKey = ValidProject(validation.companyKey, validation.getFieldValue("ProjectKey"), validation.userKey, ProjectActiveStatus.All, , 1)
                    validation.setValueOnEveryDetailRow("DefaultProjectKey", lngClientKey)

                    lngClientKey = ValidProject(validation.companyKey, validation.getFieldValue("ProjectKey"), validation.userKey, ProjectActiveStatus.All, , 1)
                    ' The project key resolved here becomes DefaultProjectKey on every detail row,
                    ' and detail rows without their own ProjectKey column fall back to it.
                    validation.setEntityKey("ProjectKey", lngClientKey)
                    validation.setValueOnEveryDetailRow("DefaultProjectKey", lngClientKey)
                    ' For a valid project, the header takes the project's currency. A blank flight
                    ' start or end date is filled from the project's start or complete date.
                    If lngClientKey > 0 Then
                        drProject = GetProjectRow(lngClientKey)
                        strPCurrencyID = OverrideBlank(drProject("CurrencyID"), "")
                        validation.setFieldValue("PCurrencyID", strPCurrencyID)
                        If validation.getFieldValue("FlightStartDate") = String.Empty Then
                            validation.setFieldValue("FlightStartDate", drProject("startDate"))
                        End If
                        If validation.getFieldValue("FlightEndDate") = String.Empty Then
                            validation.setFieldValue("FlightEndDate", drProject("CompleteDate"))
                        End If
                    End If

                    validation.setEntityKey("ClassKey", ValidClassID(validation.companyKey, validation.getFieldValue("ClassKey")))

                    validation.validLength("Contact", 200)
                    validation.validDate("PODate")
                    validation.validBoolean("PrintClientOnOrder", False)
                    validation.validLength("OrderedBy", 200)
                    validation.setEntityKey("HeaderTextKey", validStandardText(validation.companyKey, validation.getFieldValue("HeaderTextKey")))
                    validation.setEntityKey("FooterTextKey", validStandardText(validation.companyKey, validation.getFieldValue("FooterTextKey")))
                    ' The display-mode text is mapped to a code. For example, "Net and Gross" and
                    ' "Gross and Net" both give 3, and any unrecognised text, including blank,
                    ' gives -1.
                    lngGLCompanyKey = -1
                    Select Case .getFieldValue("OrderDisplayMode")
                        Case Is = "Net Only"
                            lngGLCompanyKey = 1
                        Case Is = "Gross Only"
                            lngGLCompanyKey = 2
                        Case Is = "Gross and Net", "Net and Gross"
                            lngGLCompanyKey = 3
                    End Select
                    validation.setEntityKey("OrderDisplayMode", lngGLCompanyKey)
                    lngGLCompanyKey = -1
                    ' PrebillAt text is stored as the BillAt key: Gross 0, Net 1, Commission Only
                    ' 2, and anything else -1.
                    Select Case .getFieldValue("PrebillAt")
                        Case Is = "Gross"
                            lngGLCompanyKey = 0
                        Case Is = "Net"
                            lngGLCompanyKey = 1
                        Case Is = "Commission Only"
                            lngGLCompanyKey = 2
                    End Select
                    validation.setEntityKey("BillAt", lngGLCompanyKey, True)
                    lngAppUserKey = validUser(validation.companyKey, validation.getFieldValue("ApprovedByKey"), UserType.All)
                    validation.setEntityKey("ApprovedByKey", lngAppUserKey)
                    decTotalOrderAmount = 0
                    decApproverLimit = 0
                    ' The approver's IOLimit is compared against the sum of TotalCost over all
                    ' detail rows. When there is no positive approver key, both values stay 0.
                    If lngAppUserKey > 0 Then
                        drRequest = GetUserRow(lngAppUserKey)
                        decTotalOrderAmount = validation.getSumOfAllDetailRows("TotalCost")
                        decApproverLimit = OverrideBlank(drRequest("IOLimit"), 0)
                    End If
                    ' This check runs only when validBoolean returns True for Approved. An
                    ' approved order needs an approver whose limit covers the total. An approver
                    ' result of exactly 0 raises neither error.
                    If validation.validBoolean("Approved", False) Then
                        If CBool(validation.getFieldValue("Approved")) = True Then
                            If lngAppUserKey < 0 Then
                                validation.addRowError("You may not insert an approved order without a valid approver")
                            ElseIf lngAppUserKey > 0 Then
                                If decApproverLimit < decTotalOrderAmount Then
                                    validation.addRowError("The approver specified is not authorized for this amount")
                                End If
                            End If
                        Else
                            ' For an unapproved order over the approver's limit, the default
                            ' IOApprover from preferences is tried. For example, with a limit of
                            ' 5000, a total of 8000 and a default approver whose limit is 10000,
                            ' ApprovedByKey becomes the default approver. If no default approver
                            ' is set, lngApprover stays 0 and the old limit still fails, so
                            ' ApprovedByKey becomes 0.
                            If lngAppUserKey > 0 And decApproverLimit < decTotalOrderAmount Then ' we are not inserting into an approved state and we are already past our approver's limit...find an approver with a high enough limit
                                drRequest = GetPreferenceRow(validation.companyKey)
                                lngDefaultApproverKey = OverrideBlank(drRequest("IOApprover"), 0)
                                If lngDefaultApproverKey > 0 Then ' default approver is set in preferences
                                    lngApprover = CLng(drRequest("IOApprover"))
                                    drRequest = GetUserRow(lngApprover)
                                    decApproverLimit = OverrideBlank(drRequest("IOLimit"), 0)
                                End If
                                If decApproverLimit < decTotalOrderAmount Then
                                    validation.setFieldValue("ApprovedByKey", 0)
                                Else
                                    validation.setFieldValue("ApprovedByKey", lngApprover)
                                End If
                            End If
                        End If
                    End If
                    Dim recipients As New ArrayList

                    ' NotificationContact is split on semicolons, and each part is looked up as a
                    ' user. A positive key adds an object with a UserKey entry, a result of 0 adds
                    ' a row error, and negative results are skipped without an error. An empty
                    ' field still yields one empty part.
                    For Each item In validation.getFieldValue("NotificationContact").Split(";"c)
                        Dim hshResults As New ASObject
                        lngAppUserKey = validUser(validation.companyKey, item, UserType.All)
                        If lngAppUserKey > 0 Then
                            hshResults("UserKey") = lngAppUserKey
                            recipients.Add(hshResults)
                        ElseIf lngAppUserKey = 0 Then
                            validation.addRowError("The email '" + item + "' in Notification Contact Email is not a valid recipient")
                        End If
                    Next
                    ' The collected recipients are stored as an array in the "recipients" field
                    ' for later use.
                    validation.setFieldValue("recipients", recipients.ToArray)

                    lngAppUserKey = ValidMediaEstimate(validation.companyKey, validation.getFieldValue("MediaEstimateKey"))
                    validation.setEntityKey("MediaEstimateKey", lngAppUserKey)

                    ' The estimate and project are cross-checked only when both are set. The
                    ' ClassKey entity key gets the header ClassKey, with the estimate's ClassKey
                    ' (or -1) as the OverrideBlank fallback. Office and GL company must match, and
                    ' blanks count as 0.
                    If lngAppUserKey > 0 And OverrideBlank(validation.getFieldValue("ProjectKey"), 0) > 0 Then
                        Dim drEstimate As DataRow = GetMediaEstimateRow(lngAppUserKey)
                        Dim drProj As DataRow = GetProjectRow(CType(validation.getFieldValue("ProjectKey"), Long))
                        validation.setEntityKey("ClassKey", OverrideBlank(validation.getFieldValue("ClassKey"), OverrideBlank(drEstimate("ClassKey"), -1), ""))

                        If Not (OverrideBlank(drEstimate("OfficeKey"), 0) = OverrideBlank(drProj("OfficeKey"), 0)) Then
                            validation.addRowError("The Office on the selected Project does not match the Office on the selected Media Estimate")
                        End If
                        If Not (OverrideBlank(drEstimate("GLCompanyKey"), 0) = OverrideBlank(drProj("GLCompanyKey"), 0)) Then
                            validation.addRowError("The GL Company of the selected Project does not match the GL Company of the selected Media Estimate")
                        End If
                    End If

                    ' Resolved header keys are copied down to every detail row. Detail preparation
                    ' reads HeaderGLCompanyKey to decide whether item and office lookups are
                    ' restricted.
                    validation.setValueOnEveryDetailRow("HeaderGLCompanyKey", validation.getFieldValue("GLCompanyKey", 0))
                    validation.setFieldValue("CreatedByKey", validation.userKey)
                    validation.setEntityKey("SalesTaxKey", ValidSalesTax(validation.companyKey, validation.getFieldValue("SalesTaxKey")))
                    validation.setEntityKey("SalesTax2Key", ValidSalesTax(validation.companyKey, validation.getFieldValue("SalesTax2Key")))

                    validation.setValueOnEveryDetailRow("HeaderGLCompanyKey", validation.getFieldValue("GLCompanyKey", 0))
                    validation.setValueOnEveryDetailRow("SalesTaxKey", validation.getFieldValue("SalesTaxKey", 0))
                    validation.setValueOnEveryDetailRow("SalesTax2Key", validation.getFieldValue("SalesTax2Key", 0))

                    ' FieldSetKey is set as an entity key only when the lookup returns a positive
                    ' key.
                    lngFieldSetKey = validFieldSetID(validation.companyKey, validation.getFieldValue("FieldSetKey"))
                    If lngFieldSetKey > 0 Then validation.setEntityKey("FieldSetKey", lngFieldSetKey, False, "PO Header")
                Else ' detail level
                    ' Detail-line preparation. Values copied down from the header are read here as
                    ' ordinary detail fields.
                    validation.validBoolean("Taxable", False)
                    validation.validBoolean("Taxable2", False)
                    validation.validNumber("SalesTax1Amount", 0)
                    validation.validNumber("SalesTax2Amount", 0)
                    validation.validBoolean("Billable", False)
                    ' This is 0 when the header pass did not supply a GL company, which turns off
                    ' the restricted item and office lookups below.
                    lngGLCompanyKey = validation.getFieldValue("HeaderGLCompanyKey", 0)
                    If validation.columnExists("FieldSetKey") Then
                        lngFieldSetKey = validFieldSetID(validation.companyKey, validation.getFieldValue("FieldSetKey"))
                    Else
                        lngFieldSetKey = validFieldSetID(validation.companyKey, validation.getFieldValue("FieldSetKey"))
                    End If
                    validation.setEntityKey("FieldSetKey", lngFieldSetKey)

                    If blnRestrictToGLCompany And lngGLCompanyKey > 0 Then
                        validation.setEntityKey("ItemKey", ValidItemRestrict(validation.companyKey, validation.getFieldValue("ItemKey"), ItemType.All, , lngGLCompanyKey, 0), False)
                    Else
                        validation.setEntityKey("ItemKey", ValidItem(validation.companyKey, validation.getFieldValue("ItemKey"), ItemType.All))
                    End If

                    ' A line without its own ProjectKey column inherits the header project through
                    ' DefaultProjectKey, or -1 if that is missing.
                    If Not validation.columnExists("ProjectKey") Then
                        lngClientKey = validation.getFieldValue("DefaultProjectKey", -1)
                    Else
                        lngClientKey = ValidProject(validation.companyKey, validation.getFieldValue("ProjectKey"), validation.userKey, ProjectActiveStatus.All, , 1)
                    End If
                    validation.setEntityKey("ProjectKey", lngClientKey, False)
                    If lngClientKey > 0 Then
                        drProject = GetProjectRow(lngClientKey)
                        strPCurrencyID = OverrideNull(drProject("CurrencyID"))
                        validation.setFieldValue("PCurrencyID", strPCurrencyID)
                    End If

                    ' The project exchange rate is forced to 1 when it is not positive or when the
                    ' project has no currency, so convertLineAmount always receives a positive
                    ' rate.
                    If validation.getFieldValue("PExchangeRate", 1R) <= 0 Or validation.getFieldValue("PCurrencyID").Length = 0 Then validation.setFieldValue("PExchangeRate", 1)

                    ' TaskKey is handled only when the column is present. Without a valid project
                    ' the line gets an error, and a project result of 0 skips task validation.
                    If validation.columnExists("TaskKey") Then
                        If lngClientKey < 0 Then
                            validation.addRowError("You may not specify a Task ID without providing a valid Project Number")
                        ElseIf lngClientKey > 0 Then
                            validation.setEntityKey("TaskKey", ValidTask(lngClientKey, validation.getFieldValue("TaskKey")))
                        End If
                    End If

                    validation.validDate("DetailOrderDate")
                    If blnRestrictToGLCompany And lngGLCompanyKey > 0 Then
                        validation.setEntityKey("OfficeKey", ValidOfficeRestrict(validation.companyKey, validation.getFieldValue("OfficeKey"), -1, lngGLCompanyKey, 0), False)
                    Else
                        validation.setEntityKey("OfficeKey", ValidOffice(validation.companyKey, validation.getFieldValue("OfficeKey")), False)
                    End If

                    ' Supplying a tax amount or tax key column marks the line taxable when Taxable
                    ' is 0, so an imported 0 is overridden.
                    If (validation.columnExists("SalesTax1Amount") Or validation.columnExists("SalesTaxKey")) And validation.getFieldValue("Taxable", 0) = 0 Then validation.setFieldValue("Taxable", 1)
                    If (validation.columnExists("SalesTax2Amount") Or validation.columnExists("SalesTax2Key")) And validation.getFieldValue("Taxable2", 0) = 0 Then validation.setFieldValue("Taxable2", 1)

                    ' Having a tax amount column requires a resolved tax key, which the header
                    ' pass copied down from the header's SalesTaxKey and SalesTax2Key.
                    If validation.columnExists("SalesTax1Amount") And validation.getFieldValue("SalesTaxKey", 0) = 0 Then validation.addRowError("You may not specify a sales tax amount without a valid Sales Tax ID")
                    If validation.columnExists("SalesTax2Amount") And validation.getFieldValue("SalesTax2Key", 0) = 0 Then validation.addRowError("You may not specify a sales tax 2 amount without a valid Sales Tax 2 ID")
                    ' The combined tax is written only when either amount is positive. For
                    ' example, amounts of 5 and 2.5 give a SalesTaxAmount of 7.5.
                    If validation.getFieldValue("SalesTax1Amount", 0R) > 0 Or validation.getFieldValue("SalesTax2Amount", 0R) > 0 Then
                        validation.setFieldValue("SalesTaxAmount", validation.getFieldValue("SalesTax1Amount", 0R) + validation.getFieldValue("SalesTax2Amount", 0R))
                    End If

                    ' TotalCost and GrossAmount are converted using the header ExchangeRate and
                    ' the line's PExchangeRate, giving PTotalCost and BillableCost.
                    Dim dblPTotalCost As Double = validation.convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                    Dim dblBillableCost As Double = validation.convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")
                    validation.setFieldValue("PTotalCost", dblPTotalCost)
                    validation.setFieldValue("BillableCost", dblBillableCost)
                    validation.setEntityKey("ClassKey", ValidClassID(validation.companyKey, validation.getFieldValue("ClassKey")))
                    validation.setEntityKey("DepartmentKey", ValidDepartment(validation.companyKey, validation.getFieldValue("DepartmentKey")))
                    ' FieldSetKey is set again here from validPurchaseOrderLineType, after the
                    ' validFieldSetID result set above.
                    validation.setEntityKey("FieldSetKey", validPurchaseOrderLineType(validation.companyKey, validation.getFieldValue("FieldSetKey"), -2))
                    validation.validNumber("BillableCost", 0)
                    validation.validNumber("GrossAmount", 0)
                    validation.validNumber("TotalCost", 0)
                    validation.validNumber("Markup", 0)
                    validation.validDate("DetailOrderEndDate")
                    validation.validDate("UserDate1")
                    validation.validDate("UserDate2")
                    validation.validDate("UserDate3")
                    validation.validDate("UserDate4")
                    validation.validDate("UserDate5")
                    validation.validDate("UserDate6")
                End If
                ' Returns True when the Validation object reports no row errors.
                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Runs per row after preparation and marks fields as required, based on scope, the company
        ''' preference row and settings. Returns True when no row errors exist.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                ' The preference row is read once. Its IOClientLink and IORequirePublications
                ' flags decide extra required fields, and blank values count as 0.
                Dim drTmp As DataRow = f.GetPreferenceRow(.companyKey)
                If validation.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly Then ' header level
                    ' Every header row is stamped with the insertion-order kind of purchase order.
                    validation.setFieldValue("POKind", OverrideBlank(WJAPP.Modules.Purchasing.PurchaseOrder.POKind.InsertionOrder, 0))
                    ' Validate Fields
                    validation.required("VendorKey")
                    ' When IOClientLink is 1, both header and detail rows must carry a ProjectKey.
                    If OverrideBlank(drTmp("IOClientLink"), 0) = 1 Then validation.required("ProjectKey")
                    If .s.RequireClasses Then validation.required("ClassKey")
                    validation.required("PODate")
                    validation.required("OrderedBy")
                    If .s.RequireGLCompanies Then validation.required("GLCompanyKey")
                    If OverrideBlank(drTmp("IORequirePublications"), 0) = 1 Then validation.required("CompanyMediaKey")
                Else
                    validation.required("DetailOrderDate")
                    If OverrideBlank(drTmp("IOClientLink"), 0) = 1 Then validation.required("ProjectKey")
                    If .s.RequireOffices Then validation.required("OfficeKey")
                    If .s.RequireItems Then validation.required("ItemKey")
                    validation.required("DetailOrderDate")
                    If .s.RequireDepartments Then validation.required("DepartmentKey")
                    ' TaskKey is required only when the task setting is on and IOClientLink is 1,
                    ' because a task is validated against the line's project.
                    If .s.RequireTasks And OverrideBlank(drTmp("IOClientLink"), 0) = 1 Then validation.required("TaskKey")
                    If .s.RequireClasses Then validation.required("ClassKey")
                End If
                ' Returns True when the Validation object reports no row errors.
                Return Not .rowErrorsExist
            End With
        End Function

#End Region

    End Class

End Namespace
