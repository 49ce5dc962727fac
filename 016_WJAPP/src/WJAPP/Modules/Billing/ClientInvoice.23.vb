' Validates imported client-invoice rows and answers two invoice e-mail requests. prepImport and
' validateData each branch on the field scope. Header rows turn lookup text into entity keys and
' push ClientKey, CampaignKey, GLCompanyKey and ProjectKeyDefault onto every detail row, and
' detail rows read those values back, so a header must be prepared before its details. prepImport
' converts and resolves values, and validateData enforces required fields according to company
' preferences; both return True only when no row errors exist. loadBillingInvoicesSendEmail
' packages setup data for the send-email screen, and getEmailList returns recipients and GL
' company context for a list of invoice keys.
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Works in two modes selected by validation.fieldScope. In header mode it resolves header
    ''' lookups into keys and copies shared keys onto every detail row. In detail mode it resolves
    ''' line lookups, starting from those copied keys. Problems are recorded with addRowError rather
    ''' than by stopping, so every field of the row is still processed.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim clientKey As Long = 0
        Dim projectKey As Long = 0
        Dim campaignKey As Long = 0
        Dim glCompanyKey As Long = 0
        Dim targetGlCompanyKey As Long = 0
        Dim primaryContactKey As Long = 0
        Dim restrictToGLCompany As Boolean = False
        Dim currencyID As String = ""
        With validation
            ' Read once and used in both scopes to choose between the restricted and plain lookups
            ' for GL company, client and office.
            restrictToGLCompany = Me.convertBoolean(.rights.Pref("RestrictToGLCompany"), False)
            If .fieldScope = Validation.ValidationFieldScope.header Then


                ' check required fields
                .required("InvoiceNumber")
                .validDate("InvoiceDate")
                .validDate("DueDate")
                .validDate("PostingDate")
                .validDate("ApprovalDate")
                .validDate("DeliveryDate")
                .validBoolean("Posted", False)
                .validBoolean("OpeningTransaction", False)
                .validBoolean("AdvanceBill", False)
                .validBoolean("Approved", False)

                ' If restrictToGLCompany Then Validate GL Company restriction is active
                If restrictToGLCompany Then
                    ' The restricted lookup also receives the user key. The trailing -1 is what
                    ' the code later treats as "not found".
                    glCompanyKey = ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                Else
                    glCompanyKey = ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
                    If OverrideBlank(.rights.Pref("UseGLCompany"), 0, "") = 1 Then
                        ' If lookup key was not found then use logged in company
                        If glCompanyKey = -1 Then
                            ' Only when the UseGLCompany preference is 1 and the lookup returned
                            ' -1 is the key taken from f.getGLCompanyFromFirstRowProject. That
                            ' call receives the whole validation object rather than a single field
                            ' value.
                            glCompanyKey = f.getGLCompanyFromFirstRowProject(validation)
                        End If

                    End If
                End If

                .setEntityKey("GLCompanyKey", glCompanyKey)

                ' Validate Client Key, Validate restriction if active
                If restrictToGLCompany And glCompanyKey > 0 Then
                    clientKey = f.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), ClientType.company, -1, glCompanyKey, .userKey, "transactions")
                Else
                    clientKey = ValidClient(.companyKey, .getFieldValue("ClientKey"), ClientType.company, -1)
                End If

                .setEntityKey("ClientKey", clientKey)

                'set currency information
                If (Me.convertBoolean(.rights.Pref("MultiCurrency"), False) = True) Then
                    ' The currency ID is upper-cased only for the lookup; the stored field keeps
                    ' its original text unless the -1 case clears it.
                    currencyID = UCase(.getFieldValue("CurrencyID"))
                    If currencyID.Length > 0 Then
                        ' Result codes from validCurrency: -3 and -2 add row errors, and -1 clears
                        ' the currency and sets ExchangeRate to 1. Any other result leaves both
                        ' fields as supplied.
                        Select Case Me.validCurrency(.companyKey, currencyID)
                            Case -3
                                .addRowError("You must have a bank account For this currency")
                            Case -2
                                .addRowError("Invalid currency")
                            Case -1
                                .setFieldValue("CurrencyID", "")
                                .setFieldValue("ExchangeRate", 1)
                            Case Else
                        End Select
                    Else
                        .setFieldValue("ExchangeRate", 1)
                    End If
                End If
                ' Runs whether or not multi-currency is on. For example, an ExchangeRate of 0 or
                ' -2 becomes 1, and a blank one is read as 1 and left unchanged.
                If .getFieldValue("ExchangeRate", 1R) <= 0 Then .setFieldValue("ExchangeRate", 1)


                ' Validate Project and ClientRollup
                projectKey = ValidClientProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, clientKey)
                ' Only a result of exactly 0 is reported as an error. A negative result neither
                ' errors nor sets ProjectKey, so detail rows then get no ProjectKeyDefault from
                ' this header.
                If projectKey = 0 Then
                    .addRowError("The value '" & .getFieldValue("ProjectKey") & "' in field Project Number is not valid." & _
                        "  This could be caused by the project number not being valid, " & _
                        "the project not belonging to the client, or the user not being assigned to the project")
                End If
                If projectKey > 0 Then
                    .setEntityKey("ProjectKey", projectKey)
                    ' Detail rows fall back to this ProjectKeyDefault when their own ProjectKey
                    ' does not resolve.
                    .setValueOnEveryDetailRow("ProjectKeyDefault", projectKey)
                End If

                .setEntityKey("ClassKey", ValidClassID(.companyKey, .getFieldValue("ClassKey")))

                ' The contact name is cut to 100 characters before it is used as lookup text, so
                ' the stored value and the searched value match.
                .setFieldValue("ContactName", Left(.getFieldValue("ContactName"), 100))
                ' When the client lookup gave -1, the contact is searched under the importing
                ' company instead of the client.
                primaryContactKey = validUser(IIf(clientKey > -1, clientKey, .companyKey), .getFieldValue("ContactName"), UserType.All, -1)
                If primaryContactKey > 0 Then
                    .setEntityKey("PrimaryContactKey", primaryContactKey)
                End If

                ' Validate ApprovedByKey
                .setEntityKey("ApprovedByKey", validUser(.companyKey, .getFieldValue("ApprovedByKey"), UserType.All, -1))
                .validDate("ApprovedDate")

                ' Validate Required GLAccounts
                .setEntityKey("ARAccountKey", ValidGLAccount(.companyKey, .getFieldValue("ARAccountKey"), GLAccountType.undefined, False, -1, .userKey, glCompanyKey))
                .setEntityKey("SalesTaxKey", ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
                .setEntityKey("SalesTax2Key", ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))

                ' If restrictToGLCompany Then Validate GL Restriction is active
                If restrictToGLCompany And glCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"))
                Else
                    .setEntityKey("OfficeKey", ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1))
                End If

                .setEntityKey("InvoiceTemplateKey", f.ValidInvoiceTemplate(.companyKey, .getFieldValue("InvoiceTemplateKey")))
                .setEntityKey("LayoutKey", ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))

                campaignKey = ValidCampaign(.companyKey, clientKey, .getFieldValue("CampaignKey"), ClientType.company)
                .setEntityKey("CampaignKey", campaignKey)

                .setEntityKey("LayoutKey", ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))
                .setEntityKey("TermsKey", f.ValidPaymentTerms(.companyKey, .getFieldValue("TermsKey")))

                'billing alternate payer
                .setEntityKey("AlternatePayerKey", ValidClient(.companyKey, .getFieldValue("AlternatePayerKey"), ClientType.company))
                'billing Group
                .setEntityKey("BillingGroupKey", f.ValidBillingGroup(.companyKey, .getFieldValue("BillingGroupKey"), ClientType.company))

                ' These three copies feed the first lines of the detail branch. A detail row
                ' prepared before its header would read 0 for each of them.
                .setValueOnEveryDetailRow("ClientKey", clientKey)
                .setValueOnEveryDetailRow("CampaignKey", campaignKey)
                .setValueOnEveryDetailRow("GLCompanyKey", glCompanyKey)


            Else ' invoice detail
                ' Values copied here by the header pass. The default 0 applies when the header
                ' never ran.
                clientKey = .getFieldValue("ClientKey", 0L)
                campaignKey = .getFieldValue("CampaignKey", 0L)
                glCompanyKey = .getFieldValue("GLCompanyKey", 0L)

                ' Validate OtherGLCompany Key
                targetGlCompanyKey = ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"), -1)
                If targetGlCompanyKey = glCompanyKey Then targetGlCompanyKey = -1
                If targetGlCompanyKey > 0 Then glCompanyKey = targetGlCompanyKey
                .setEntityKey("TargetGLCompanyKey", targetGlCompanyKey)
                ' If restrictToGLCompany Then Validate GL Restriction is active
                If restrictToGLCompany And glCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"))
                Else
                    .setEntityKey("OfficeKey", ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1))
                End If

                projectKey = ValidClientProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, clientKey)
                ' A negative project result falls back to the header default, or to -1 if none was
                ' copied. The value 0 is reported as an error, and any other value, including -1,
                ' is stored as ProjectKey.
                If projectKey < 0 Then projectKey = .getFieldValue("ProjectKeyDefault", -1)
                If projectKey = 0 Then
                    .addRowError("Please check to make sure the project is active, the project number is valid, the client on the project matches the project number and the user has the correct rights. ")
                Else
                    .setEntityKey("ProjectKey", projectKey)
                End If

                ' Task validation needs a project. A project key of -1 becomes an error here, and
                ' a project key of 0 has already been reported above, so it is silently skipped.
                If .columnExists("TaskKey") Then
                    If projectKey < 0 Then
                        .addRowError("You must specify a Project Number in order to validate the Task ID")
                        'validate the task key
                    ElseIf projectKey > 0 Then
                        .setEntityKey("TaskKey", ValidTask(projectKey, .getFieldValue("TaskKey"), TaskRestriction.taskList))
                    End If
                End If

                ' Validate Required GLAccounts
                .setEntityKey("SalesAccountKey", ValidGLAccount(.companyKey, .getFieldValue("SalesAccountKey"), GLAccountType.undefined, False, -1, .userKey, glCompanyKey))
                .setEntityKey("ClassKey", ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                .setEntityKey("DepartmentKey", ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))

                'validate workType
                .setEntityKey("WorkTypeKey", ValidBillingItem(.getFieldValue("WorkTypeKey"), .companyKey))
                .setEntityKey("RetainerKey", f.ValidRetainer(.companyKey, clientKey, .getFieldValue("RetainerKey")))

                'validate campaignSegment
                If (campaignKey > 0) Then
                    ' Segments are looked up only within a resolved campaign. Otherwise
                    ' CampaignSegmentKey is left untouched.
                    .setEntityKey("CampaignSegmentKey", f.ValidCampaignSegment(campaignKey, .getFieldValue("CampaignSegmentKey")))
                End If

                ' The first Select normalises the item type text to a table name. For example,
                ' "service" becomes "tService". Unrecognised text adds an error and keeps its
                ' value, so the second Select matches nothing. "TITLE" maps to tTitle, which the
                ' second Select does not look up.
                If .getFieldValue("Entity").Length > 0 Then
                    Select Case .getFieldValue("Entity").ToUpper()
                        Case "ITEM"
                            .setFieldValue("Entity", "tItem")
                        Case "SERVICE"
                            .setFieldValue("Entity", "tService")
                        Case "TITLE"
                            .setFieldValue("Entity", "tTitle")
                        Case Else
                            .addRowError("The value for Item Type can only be Item or Service")
                    End Select
                    Select Case .getFieldValue("Entity")
                        Case "tItem"
                            ' primaryContactKey is reused here to hold the item key. ItemKey and
                            ' ServiceKey are written straight into the row, not through
                            ' setEntityKey.
                            primaryContactKey = ValidItem(.companyKey, .getFieldValue("EntityKey"))
                            .setEntityKey("EntityKey", primaryContactKey)
                            .row("ItemKey") = primaryContactKey
                        Case "tService"
                            primaryContactKey = validService(.companyKey, .getFieldValue("EntityKey"))
                            .setEntityKey("EntityKey", primaryContactKey)
                            .row("ServiceKey") = primaryContactKey
                    End Select
                Else
                    ' Without an entity type, both item and service keys are forced to 0.
                    .setFieldValue("ItemKey", 0)
                    .setFieldValue("ServiceKey", 0)
                End If

                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)
                ' validNumber checks the numeric fields first. The lines below then turn any blank
                ' value into 0, so the sum on the next step always has two values.
                .validNumber("Quantity", 0)
                .validNumber("UnitAmount", 0)
                .validNumber("TotalAmount", 0)
                .validNumber("SalesTax1Amount", 0)
                .validNumber("SalesTax2Amount", 0)

                If .getFieldValue("Quantity").Length = 0 Then .setFieldValue("Quantity", 0)
                If .getFieldValue("UnitAmount").Length = 0 Then .setFieldValue("UnitAmount", 0)
                If .getFieldValue("TotalAmount").Length = 0 Then .setFieldValue("TotalAmount", 0)
                If .getFieldValue("SalesTax1Amount").Length = 0 Then .setFieldValue("SalesTax1Amount", 0)
                If .getFieldValue("SalesTax2Amount").Length = 0 Then .setFieldValue("SalesTax2Amount", 0)
                ' The combined tax is the sum of the two tax fields. For example, "12.50" and a
                ' blank second tax (now 0) give a SalesTaxAmount of 12.50.
                .setFieldValue("SalesTaxAmount",
                               OverrideBlank(.getFieldValue("SalesTax1Amount"), 0, "", Validation.ValidationFields.isCurrency) +
                               OverrideBlank(.getFieldValue("SalesTax2Amount"), 0, "", Validation.ValidationFields.isCurrency))

                .setFieldValue("LineSubject", Left(.getFieldValue("LineSubject"), 100))

                ' The display option text maps to a code: "No Detail" becomes 1, "Sub Item
                ' Details" becomes 2, and "Transactions" becomes 3, ignoring case. Any other text
                ' stays as supplied.
                If .getFieldValue("DisplayOption").Length > 0 Then
                    Select Case .getFieldValue("DisplayOption").ToUpper()
                        Case "NO DETAIL"
                            .setFieldValue("DisplayOption", 1)
                        Case "SUB ITEM DETAILS"
                            .setFieldValue("DisplayOption", 2)
                        Case "TRANSACTIONS"
                            .setFieldValue("DisplayOption", 3)
                    End Select
                End If

            End If  'end of invoice detail section

        End With
        ' Success means no row errors were recorded for this row, in either scope.
        Return Not validation.rowErrorsExist


    End Function

    ''' <summary>
    ''' Enforces required fields after conversion, using the same header/detail split as prepImport.
    ''' Several requirements depend on company preferences read through OverrideBlank with a default
    ''' of 0.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

        With validation
            If .fieldScope = Validation.ValidationFieldScope.header Then
                ' PostToGL comes from the company preference row rather than from rights.Pref.
                Dim preferencesRow As DataRow = GetPreferenceRow(.companyKey)
                Dim postToGL As Integer = OverrideBlank(preferencesRow("PostToGL"), 0, "")

                .required("ClientKey")

                If OverrideBlank(.rights.Pref("RequireClasses"), 0, "") = 1 Then
                    .required("ClassKey")
                End If

                If OverrideBlank(.rights.Pref("RequireGLCompany"), 0, "") = 1 Then
                    .required("GLCompanyKey")
                End If

                If OverrideBlank(.rights.Pref("RequireGLAccounts"), 0, "") = 1 Then
                    .required("ARAccountKey")
                End If
                .required("InvoiceDate")
                .required("DueDate")
                .required("ApprovedByKey")
                ' An opening transaction switches posting off for this row only. For example, with
                ' PostToGL = 1 and OpeningTransaction = 1, PostingDate is not required.
                If OverrideBlank(.getFieldValue("OpeningTransaction"), 0, "") = 1 Then
                    postToGL = 0
                End If
                If postToGL = 1 Then
                    .required("PostingDate")
                End If

            Else ' invoice detail
                ' Detail rows always need LineSubject. Office, class, department and sales account
                ' are required only when their preference equals 1.
                .required("LineSubject")

                If OverrideBlank(.rights.Pref("RequireOffice"), 0, "") = 1 Then
                    .required("OfficeKey")
                End If

                If OverrideBlank(.rights.Pref("RequireClasses"), 0, "") = 1 Then
                    .required("ClassKey")
                End If

                If OverrideBlank(.rights.Pref("RequireDepartment"), 0, "") = 1 Then
                    .required("DepartmentKey")
                End If

                If OverrideBlank(.rights.Pref("RequireGLAccounts"), 0, "") = 1 Then
                    .required("SalesAccountKey")
                End If
            End If  'end of invoice detail section

        End With
        Return Not validation.rowErrorsExist

    End Function

    Public Function loadBillingInvoicesSendEmail(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' When initRequest fails, the response object it prepared is returned unchanged.
        If Not initRequest(request, True, False) Then Return response

        Dim gridName As String = ""
        Dim cacheKeys As String = ""
        ' Comma-separated preference names handed to packageSetup together with the data name.
        Dim prefList As String = "FirstMonth,DefaultEmailInvoiceMessage,GLCoDefaultCCReceiptMessage," &
            "DefaultCCReceiptMessage,UseApprovalComments,RequireApprovalComments," &
            "UseRejectComments,RequireRejectComments"
        Dim dataName As String = "billingInvoicesSendEmail"

        ' Setup is packaged only when the "loaded" flag is not already set. Otherwise the response
        ' carries whatever data already holds.
        If Not loaded("loaded") Then
            Me.packageSetup(data, gridName, cacheKeys, prefList, dataName)
        End If

        Return Me.setResponse()

    End Function

    Public Function getEmailList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then Return response

        ' InvoiceKeys is a comma-separated list. Each entry must pass checkAccess on tInvoice, and
        ' one denial ends the request with an access-denied response.
        Dim InvoiceKeys As String = OverrideBlank(parms.Item("InvoiceKeys"))
        Dim strIn As String() = Split(InvoiceKeys, ",")
        Dim invoiceKey As Integer
        Dim sql As String
        Dim dtGroups As DataTable
        Dim singleGLCo As Boolean
        Dim checkedKeys As New List(Of String)
        ' Each string from the split is converted to Integer when assigned to invoiceKey. The
        ' rejoined InvoiceKeys therefore holds only numeric text before it is placed into both
        ' queries.
        For Each invoiceKey In strIn
            If Not checkAccess("tInvoice", OverrideBlank(invoiceKey, 0, "")) Then Return setResponseAccessDenied()
            checkedKeys.Add(invoiceKey.ToString())
        Next
        InvoiceKeys = String.Join(",", checkedKeys)

        ' One row per invoice. The contact is the client's BillingEmailContact when it is set,
        ' otherwise the invoice's PrimaryContactKey. UserName and Email come from the billing
        ' contact only when that user has a non-blank email.
        sql = "Select i.InvoiceKey, HeaderComment, i.InvoiceNumber, i.InvoiceStatus, i.ParentInvoice, ISNULL(cli.BillingEmailContact, i.PrimaryContactKey) as ContactKey " & vbCrLf
        sql = sql & " ,case when isnull(u2.Email, '') = '' " & vbCrLf
        sql = sql & " then u.FirstName + ' ' + u.LastName " & vbCrLf
        sql = sql & " else u2.FirstName + ' ' + u2.LastName " & vbCrLf
        sql = sql & " end as UserName " & vbCrLf
        sql = sql & " ,case when isnull(u2.Email, '') = '' " & vbCrLf
        sql = sql & " then u.Email " & vbCrLf
        sql = sql & " else u2.Email " & vbCrLf
        sql = sql & " end as Email " & vbCrLf
        ' InvoiceEmails uses a different test from Email: it follows BillingEmailContact > 0. For
        ' example, a billing contact with a blank email gives the primary contact's Email but the
        ' billing contact's InvoiceEmails.
        sql = sql & " ,case when cli.BillingEmailContact > 0 then isnull(u2.InvoiceEmails, '')" & vbCrLf
        sql = sql & " else isnull(u.InvoiceEmails, '')  end as InvoiceEmails " & vbCrLf
        sql = sql & " , glc.DefaultEmailInvoiceMessage" & vbCrLf
        sql = sql & " from tInvoice i (nolock) " & vbCrLf
        sql = sql & " Left outer join tCompany cli (nolock) on i.ClientKey = cli.CompanyKey " & vbCrLf
        sql = sql & " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey " & vbCrLf
        sql = sql & " Left outer join tUser u2 (nolock) on cli.BillingEmailContact = u2.UserKey " & vbCrLf
        sql = sql & " Left outer join tGLCompany glc (nolock) on i.GLCompanyKey = glc.GLCompanyKey " & vbCrLf
        sql = sql & " Where i.InvoiceKey in (" & InvoiceKeys & ")"
        ' Sorting by ContactKey keeps each recipient's invoices together, in invoice-number order.
        sql = sql & " Order By ContactKey, InvoiceNumber"
        d.RemoveParameters()
        dt = d.ExecuteDataTable(CommandType.Text, sql)
        addTable(dt, "invoices")

        'GetGLCoSql
        d.RemoveParameters()
        sql = ""
        ' Lists the distinct GL companies among the selected invoices. Invoices with no GL company
        ' are excluded by the IS NOT NULL filter.
        sql = sql & "SELECT Distinct(glc.GLCompanyKey), glc.GLCompanyName " & vbCrLf
        sql = sql & " from tInvoice i (nolock) " & vbCrLf
        sql = sql & " Left outer join tCompany cli (nolock) on i.ClientKey = cli.CompanyKey " & vbCrLf
        sql = sql & " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey " & vbCrLf
        sql = sql & " Left outer join tUser u2 (nolock) on cli.BillingEmailContact = u2.UserKey " & vbCrLf
        sql = sql & " Left outer join tGLCompany glc (nolock) on i.GLCompanyKey = glc.GLCompanyKey " & vbCrLf
        sql = sql & " Where i.InvoiceKey in (" & InvoiceKeys & ")" & vbCrLf
        sql = sql & " AND glc.GLCompanyKey is not null"
        dtGroups = d.ExecuteDataTable(CommandType.Text, sql)

        singleGLCo = False
        If Not IsNothing(dtGroups) Then
            ' GL company key and name are returned only when exactly one GL company is found. With
            ' none or several, neither is added and the flag below is False.
            If dtGroups.Rows.Count = 1 Then
                singleGLCo = True
                data.Add("glCompanyKey", dtGroups.Rows(0)("GLCompanyKey"))
                data.Add("glCompanyName", dtGroups.Rows(0)("GLCompanyName"))
            End If
        End If

        ' Added on every successful call, so the client can rely on this flag being present even
        ' when no GL company key is sent.
        data.Add("useGLCompanyMessage", singleGLCo)

        Return Me.setResponse()

    End Function

End Class
End Namespace
