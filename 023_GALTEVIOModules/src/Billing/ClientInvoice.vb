' Validates imported client invoices and serves the invoice editor's server calls. Import runs in
' two scopes: the header row, where header keys are resolved and copied onto every detail row, and
' each detail row, which reads those copied keys back from its own row. prepImport resolves and
' normalizes the fields, and validateData then enforces which fields are required. The other
' public calls load a full invoice, return header defaults when the project or campaign changes,
' list a client's retainers, and move an invoice to status 2 (submitted), optionally emailing the
' approver.
Imports Microsoft.VisualBasic
Imports System.Data
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Collections

Namespace Billing

    Partial Public Class ClientInvoice
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        Public InvoiceOverApplyOnEachLine As Boolean = False
        Private invoice As Object
        Private lines As Array
        Private laborDetails As Array
        Private expenseDetails As Array
        Private invoicetaxes As Array
        Private invoicelinetaxes As Array
        Private prepayments As Array
        Private credits As Array
        Private advbills As Array
        Private advbilltaxes As Array
        Private splits As Array
        Private addresses As Array
        Private hAddresses As New Hashtable
        Private invoiceKey As Long
        Dim f As New GALTEVIO.Framework.Functions

        Const ACTION_INSERTED As String = "Inserted"
        Const ACTION_UNAPPLIED As String = "Unapplied"

        Protected msInvoiceKeys As String = ""
        Protected mhtStatus As New Hashtable
        Protected mlClassKey As Long
        Protected mdteCheckDate As Date
        Protected mlInvoiceKey As Long
        Protected mlClientKey As Long
        Protected mlGLCompanyKey As Long
        Protected miUseGLCompany As Integer

        ''' <summary>
        ''' Runs once per row with two branches. The server-scope branch handles the invoice header:
        ''' it resolves entity keys and writes ClientKey, CampaignKey, GLCompanyKey and, when
        ''' positive, ProjectKeyDefault onto every detail row. The other branch handles one detail
        ''' line and reads those values back from that line, so the header pass must run before the
        ''' detail pass. Returns True only when this row has no recorded errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim derivedClientKey As Long = 0
            Dim derivedProjectKey As Long = 0
            Dim derivedCampaignKey As Long = 0
            Dim derivedGLCompanyKey As Long = 0
            Dim derivedTargetGLCompanyKey As Long = 0
            Dim validatedKey As Long = 0
            Dim restrictToGLCompany As Boolean = False
            Dim currStr As String = ""

            With validation
                ' Read once here because both branches use it to choose between the restricted and
                ' unrestricted lookups.
                restrictToGLCompany = .s.RestrictToGLCompany

                If .FieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.server Then

                    ' Required columns
                    .required("InvoiceNumber")

                    ' Check the data format
                    .validDate("InvoiceDate")
                    .validDate("DueDate")
                    .validDate("PostingDate")
                    .validDate("ApprovalDate")
                    .validBoolean("OpeningTransaction", False)
                    .validBoolean("AdvanceBill", False)
                    .validBoolean("Approved", False)

                    ' A positive key means an existing invoice already has this number, so the row
                    ' is rejected as a duplicate.
                    validatedKey = f.ValidInvoice(.companykey, .getFieldValue("InvoiceNumber"))
                    If validatedKey > 0 Then .addRowError("This Invoice Number has already been used")

                    ' Validate GLCompany first so we can use GLCompanyKey to validate GLAccount
                    If restrictToGLCompany Then
                        derivedGLCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                    Else
                        derivedGLCompanyKey = f.ValidGLCompany(.companykey, .getFieldValue("GLCompanyKey"))
                    End If
                    .setEntityKey("GLCompanyKey", derivedGLCompanyKey)

                    ' The restricted client lookup runs only when the setting is on and the GL
                    ' company resolved to a positive key. Otherwise the plain lookup is used, so a
                    ' failed GL company lookup does not also narrow the client lookup.
                    If restrictToGLCompany And derivedGLCompanyKey > 0 Then
                        derivedClientKey = f.ValidClientRestrict(.companykey, .getFieldValue("ClientKey"), 0, , derivedGLCompanyKey, .userKey, "transactions")
                    Else
                        derivedClientKey = f.ValidClient(.companykey, .getFieldValue("ClientKey"))
                    End If
                    .setEntityKey("ClientKey", derivedClientKey)

                    ' Runs only when the MultiCurrency session value is 1. The currency ID is
                    ' uppercased before lookup. A result of -3 or -1 is a row error, and -2 clears
                    ' the currency and sets the rate to 1. Any other result leaves the row as it
                    ' is, and a blank currency sets the rate to 1.
                    If CDbl(.s.Session("MultiCurrency")) = 1 Then
                        currStr = UCase(.getFieldValue("CurrencyID"))
                        If currStr.Length > 0 Then
                            validatedKey = f.validCurrency(.companyKey, currStr)
                            Select Case validatedKey
                                Case -3
                                    .addRowError("You must have a bank account for this currency")
                                Case -2
                                    .setFieldValue("CurrencyID", "")
                                    .setFieldValue("ExchangeRate", 1)
                                Case -1
                                    .addRowError("Invalid currency")
                            End Select
                        Else
                            .setFieldValue("ExchangeRate", 1)
                        End If
                    End If
                    ' Also runs when multi-currency is off. A rate of 0 or -0.5 becomes 1, and a
                    ' rate of 1.35 is kept.
                    If .getFieldValue("ExchangeRate", 1.0) <= 0 Then .setFieldValue("ExchangeRate", 1)

                    ' The project is checked against the client key derived above, so the client
                    ' has to be resolved first.
                    derivedProjectKey = f.ValidClientProject(.companykey, .getFieldValue("ProjectKey"), .userKey, derivedClientKey)
                    .setEntityKey("ProjectKey", derivedProjectKey)

                    ' Only a positive project key is copied onto detail rows as ProjectKeyDefault.
                    ' Detail rows fall back to this value when their own project does not resolve.
                    If derivedProjectKey > 0 Then .setValueOnEveryDetailRow("ProjectKeyDefault", derivedProjectKey)

                    .setEntityKey("ClassKey", f.ValidClassID(.companykey, .getFieldValue("ClassKey")))

                    ' The contact name is cut to 100 characters before the user lookup.
                    ' PrimaryContactKey is set only on a positive match, so an unmatched name
                    ' leaves it untouched.
                    .setFieldValue("ContactName", Left(.getFieldValue("ContactName"), 100))
                    validatedKey = f.validUser(.companykey, .getFieldValue("ContactName"))
                    If validatedKey > 0 Then
                        .setEntityKey("PrimaryContactKey", validatedKey)
                    End If

                    .setEntityKey("ApprovedByKey", f.validUser(.companyKey, .getFieldValue("ApprovedByKey")))
                    .validDate("ApprovedDate")
                    ' The AR account is validated within the derived GL company, which is why the
                    ' GL company is resolved first.
                    .setEntityKey("ARAccountKey", f.ValidGLAccount(.companykey, .getFieldValue("ARAccountKey"), 0, False, , .userKey, derivedGLCompanyKey))
                    .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companykey, .getFieldValue("SalesTaxKey")))
                    .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companykey, .getFieldValue("SalesTax2Key")))

                    ' Uses the same rule as the client lookup: restricted office lookup only when
                    ' the setting is on and the GL company key is positive.
                    If restrictToGLCompany And derivedGLCompanyKey > 0 Then
                        .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , derivedGLCompanyKey, , "transactions"))
                    Else
                        .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                    End If
                    .setEntityKey("InvoiceTemplateKey", f.ValidInvoiceTemplate(.companyKey, .getFieldValue("InvoiceTemplateKey")))

                    ' The campaign is resolved for the derived client, so the campaign depends on
                    ' the client result.
                    derivedCampaignKey = f.ValidCampaign(.companyKey, derivedClientKey, .getFieldValue("CampaignKey"))
                    .setEntityKey("CampaignKey", derivedCampaignKey)

                    .setEntityKey("LayoutKey", f.ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))

                    .setEntityKey("TermsKey", f.ValidPaymentTerms(.companyKey, .getFieldValue("TermsKey")))

                    ' Copied onto every detail row without a check, so a zero or negative derived
                    ' key is copied as well. The detail branch reads these through getFieldValue.
                    .setValueOnEveryDetailRow("ClientKey", derivedClientKey)
                    .setValueOnEveryDetailRow("CampaignKey", derivedCampaignKey)
                    .setValueOnEveryDetailRow("GLCompanyKey", derivedGLCompanyKey)

                Else
                    ' These values come from the header pass, which copied them onto this line.
                    derivedClientKey = .getFieldValue("ClientKey", 0)
                    derivedCampaignKey = .getFieldValue("CampaignKey", 0)
                    derivedGLCompanyKey = .getFieldValue("GLCompanyKey", 0)
                    ' A target GL company equal to the line's own GL company becomes -1, so it is
                    ' not treated as a separate target. A positive target replaces the GL company
                    ' used below. For example, with header GL company 5, a target of 5 gives -1
                    ' and validation uses 5, while a target of 7 makes the office and
                    ' sales-account checks use 7.
                    derivedTargetGLCompanyKey = f.ValidGLCompany(.companykey, .getFieldValue("TargetGLCompanyKey"))
                    If derivedTargetGLCompanyKey = derivedGLCompanyKey Then derivedTargetGLCompanyKey = -1
                    If derivedTargetGLCompanyKey > 0 Then derivedGLCompanyKey = derivedTargetGLCompanyKey
                    .setEntityKey("TargetGLCompanyKey", derivedTargetGLCompanyKey)

                    If restrictToGLCompany And derivedGLCompanyKey > 0 Then
                        .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , derivedGLCompanyKey, , "transactions"))
                    Else
                        .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                    End If
                    derivedProjectKey = f.ValidClientProject(.companykey, .getFieldValue("ProjectKey"), .userKey, derivedClientKey)
                    ' When the line's own project does not resolve to a key of zero or more, the
                    ' line falls back to the ProjectKeyDefault column copied from the header.
                    If derivedProjectKey < 0 Then derivedProjectKey = .getFieldValue("ProjectKeyDefault", -1)
                    .setEntityKey("ProjectKey", derivedProjectKey)
                    ' Tasks are checked only when a TaskKey column is present. A negative project
                    ' is an error, a positive one validates the task within that project, and a
                    ' project key of 0 leaves the task as supplied.
                    If .columnExists("TaskKey") Then
                        If derivedProjectKey < 0 Then
                            .addRowError("You must specify a Project Number in order to validate the Task ID")
                        ElseIf derivedProjectKey > 0 Then
                            .setEntityKey("TaskKey", f.ValidTask(derivedProjectKey, .getFieldValue("TaskKey")))
                        End If
                    End If

                    .setEntityKey("SalesAccountKey", f.ValidGLAccount(.companykey, .getFieldValue("SalesAccountKey"), 0, False, , .userKey, derivedGLCompanyKey))
                    .setEntityKey("ClassKey", f.ValidClassID(.companykey, .getFieldValue("ClassKey")))
                    .setEntityKey("DepartmentKey", f.ValidDepartment(.companykey, .getFieldValue("DepartmentKey")))
                    .setEntityKey("WorkTypeKey", f.ValidBillingItem(.getFieldValue("WorkTypeKey"), .companyKey))
                    .setEntityKey("RetainerKey", f.ValidRetainer(.companyKey, derivedClientKey, .getFieldValue("RetainerKey")))
                    ' Segments are validated only under a positive campaign key taken from the
                    ' header.
                    If derivedCampaignKey > 0 Then
                        .setEntityKey("CampaignSegmentKey", f.ValidCampaignSegment(derivedCampaignKey, .getFieldValue("CampaignSegmentKey")))
                    End If
                    ' The item type is matched case-insensitively and rewritten to an internal
                    ' name, so "item" becomes tItem. An unrecognized value is a row error and
                    ' keeps its text, so the second Select matches nothing. tTitle has no case in
                    ' the second Select, so its EntityKey is left as supplied.
                    If .getFieldValue("Entity").Length > 0 Then
                        Select Case .getFieldValue("Entity").ToUpper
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
                                validatedKey = f.ValidItem(.companyKey, .getFieldValue("EntityKey"))
                                .setEntityKey("EntityKey", validatedKey)
                                ' The validated key goes both into EntityKey and straight into the
                                ' row as ItemKey, so later steps can read the line's item by
                                ' either name.
                                CType(.row, Hashtable)("ItemKey") = validatedKey
                            Case "tService"
                                validatedKey = f.validService(.companyKey, .getFieldValue("EntityKey"))
                                .setEntityKey("EntityKey", validatedKey)
                                CType(.row, Hashtable)("ServiceKey") = validatedKey
                        End Select
                    Else
                        ' With no item type given, both item and service keys are set to 0, so the
                        ' line refers to neither.
                        .setFieldValue("ItemKey", 0)
                        .setFieldValue("ServiceKey", 0)
                    End If
                    .validBoolean("Taxable", False)
                    .validBoolean("Taxable2", False)
                    ' The format checks run first, and blank amounts are then set to 0 so that the
                    ' sum below always has numbers.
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
                    ' SalesTaxAmount is the sum of the two tax amounts. For example, 1.25 and 0.75
                    ' give 2.
                    .setFieldValue("SalesTaxAmount", u.OverrideBlank(.getFieldValue("SalesTax1Amount"), 0.0, "", 2) + u.OverrideBlank(.getFieldValue("SalesTax2Amount"), 0.0, "", 2))
                    .setFieldValue("LineSubject", Left(.getFieldValue("LineSubject"), 100))
                End If

                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Runs the required-field checks on rows that prepImport has already normalized. The
        ''' header scope and the line scope each have their own list. Some requirements depend on
        ''' session settings, and the posting date depends on a company preference. Returns True
        ''' only when the row has no errors.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                If .FieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.server Then

                    ' Determine if transactions get posted to the general ledger
                    Dim drp As DataRow
                    ' The company preference row decides whether a posting date is needed for this
                    ' header.
                    drp = f.GetPreferenceRow(.companyKey)
                    Dim iPostToGL As Integer = u.OverrideBlank(drp("PostToGL"), 0, "")

                    .required("ClientKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    If .s.RequireGLCompanies Then .required("GLCompanyKey")
                    If .s.RequireGLAccounts Then .required("ARAccountKey")

                    .required("InvoiceDate")
                    .required("DueDate")
                    .required("ApprovedByKey")

                    ' An opening transaction never requires a posting date. For example, with
                    ' PostToGL 1 and OpeningTransaction 1, PostingDate stays optional, and with
                    ' OpeningTransaction 0 it is required.
                    If u.OverrideBlank(.getFieldValue("OpeningTransaction"), 0, "") = 1 Then iPostToGL = 0
                    If iPostToGL = 1 Then .required("PostingDate")
                Else

                    ' The line scope always requires a subject. Office, class, department and
                    ' sales account are required only when the matching session setting is on.
                    .required("LineSubject")
                    If .s.RequireOffices Then .required("OfficeKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    If .s.RequireDepartments Then .required("DepartmentKey")
                    If .s.RequireGLAccounts Then .required("SalesAccountKey")
                End If
                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Loads one invoice for the editor from a single stored procedure that returns 15 result
        ''' sets, which are named by position. The table order here must match the procedure's
        ''' result order, or data will be sent under the wrong name. dt is left pointing at the
        ''' header table.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response     ' Invalid company login - session expired
            Dim ds As DataSet

            ' Clear all the parameters so we can re-use the db object
            d.RemoveParameters()

            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey"), 0, ""))
            ds = d.ExecuteDataset("sptInvoiceGetDetail")
            dt = ds.Tables(0)

            addTable(ds.Tables(0), "header", "")
            addTable(ds.Tables(1), "lines", "")
            addTable(ds.Tables(2), "labor", "")
            addTable(ds.Tables(3), "expenses", "")
            addTable(ds.Tables(4), "invoicetaxes", "")
            addTable(ds.Tables(5), "invoicelinetaxes", "")
            addTable(ds.Tables(6), "addresses", "")
            addTable(ds.Tables(7), "prepayments", "")
            addTable(ds.Tables(8), "payments", "")
            addTable(ds.Tables(9), "credits", "")
            addTable(ds.Tables(10), "advbills", "")
            addTable(ds.Tables(11), "advbilltaxes", "")
            addTable(ds.Tables(12), "splits", "")
            addTable(ds.Tables(13), "retainers", "")
            addTable(ds.Tables(14), "segments", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the header defaults to apply when the invoice's project changes: GL company,
        ''' office, class, account manager, billing contact, layout, retainer, campaign, segment and
        ''' billing group. If the project is not found, every value goes back as 0 or an empty
        ''' string and ParentInvoice is 0.
        ''' </summary>
        Public Function headerChangeProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response     ' Invalid company login - session expired

            Dim projectKey As Long
            Dim dr As DataRow
            Dim projectGLCompanyKey As Long = 0
            Dim projectGLCompanyID As String = ""
            Dim projectGLCompanyName As String = ""
            Dim classKey As Long = 0
            Dim classID As String = ""
            Dim className As String = ""
            Dim officeKey As Long = 0
            Dim officeID As String = ""
            Dim officeName As String = ""
            Dim accountManagerKey As Long = 0
            Dim accountManagerName As String = ""
            Dim billingContactKey As Long = 0
            Dim billingContactName As String = ""
            Dim layoutKey As Long = 0
            Dim layoutName As String = ""
            Dim retainerKey As Long = 0
            Dim campaignKey As Long = 0
            Dim campaignSegmentKey As Long = 0
            Dim dtSplits As New DataTable
            Dim parentInvoice As Integer


            Dim billingGroupKey As Long
            Dim billingGroupCode As String = ""
            projectKey = u.OverrideBlank(parms("ProjectKey"), 0, "")


            parentInvoice = 0

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            dr = d.ExecuteDataRow("sptProjectGetBasic")
            If d.Populated Then
                projectGLCompanyKey = u.OverrideNull(dr("GLCompanyKey"), 0)
                projectGLCompanyID = u.OverrideNull(dr("GLCompanyID"), "")
                projectGLCompanyName = u.OverrideNull(dr("GLCompanyName"), "")
                officeKey = u.OverrideNull(dr("OfficeKey"), 0)
                officeID = u.OverrideNull(dr("OfficeID"), "")
                officeName = u.OverrideNull(dr("OfficeName"), "")
                classKey = u.OverrideNull(dr("ClassKey"), 0)
                classID = u.OverrideNull(dr("ClassID"), "")
                className = u.OverrideNull(dr("ClassName"), "")
                accountManagerKey = u.OverrideNull(dr("AccountManager"), 0)
                accountManagerName = u.OverrideNull(dr("AccountManagerName"), "")
                billingContactKey = u.OverrideNull(dr("BillingContact"), 0)
                billingContactName = u.OverrideNull(dr("BillingContactName"), "")
                layoutKey = u.OverrideNull(dr("LayoutKey"), 0)
                layoutName = u.OverrideNull(dr("LayoutName"), "")
                retainerKey = u.OverrideNull(dr("RetainerKey"), 0)
                campaignKey = u.OverrideNull(dr("CampaignKey"), 0)
                campaignSegmentKey = u.OverrideNull(dr("CampaignSegmentKey"), 0)
                ' The parameters are cleared again because the same command object is reused for
                ' the split-billing query. dr still holds the project row, so the billing group
                ' fields below are read from the project, not from the splits.
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", projectKey)
                dtSplits = d.ExecuteDataTable("sptProjectSplitBillingGetByProject")
                ' ParentInvoice becomes 1 only when the project has split-billing rows, which
                ' marks this invoice as the parent of a split.
                If d.Populated Then parentInvoice = 1
                billingGroupKey = u.OverrideNull(dr("BillingGroupKey"), 0)
                billingGroupCode = u.OverrideNull(dr("BillingGroup"), "")

            End If

            data.Add("GLCompanyKey", projectGLCompanyKey)
            data.Add("GLCompanyID", projectGLCompanyID)
            data.Add("GLCompanyName", projectGLCompanyName)
            data.Add("ClassKey", classKey)
            data.Add("ClassID", classID)
            data.Add("ClassName", className)
            data.Add("OfficeKey", officeKey)
            data.Add("OfficeID", officeID)
            data.Add("OfficeName", officeName)
            data.Add("AccountManager", accountManagerKey)
            data.Add("AccountManagerName", accountManagerName)
            data.Add("BillingContact", billingContactKey)
            data.Add("BillingContactName", billingContactName)
            data.Add("LayoutKey", layoutKey)
            data.Add("LayoutName", layoutName)
            data.Add("RetainerKey", retainerKey)
            data.Add("CampaignKey", campaignKey)
            data.Add("CampaignSegmentKey", campaignSegmentKey)
            data.Add("BillingGroupKey", billingGroupKey)
            data.Add("BillingGroupCode", billingGroupCode)
            data.Add("ParentInvoice", parentInvoice)
            ' The split rows are included only for a parent invoice, so callers must check
            ' ParentInvoice before reading splits.
            If parentInvoice = 1 Then data.Add("splits", dtSplits)
            Return setResponse
        End Function


        ''' <summary>
        ''' Returns the campaign's MultipleSegments flag and its segment list when the campaign
        ''' changes. The flag stays 0 when the campaign is not found, and the segment list is
        ''' queried even for a campaign key of 0.
        ''' </summary>
        Public Function headerChangeCampaign(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response     ' Invalid company login - session expired

            Dim campaignKey As Long
            Dim dr As DataRow
            Dim iMultipleSegments As Integer

            campaignKey = u.OverrideBlank(parms("CampaignKey"), 0, "")

            d.RemoveParameters()
            d.AddParameter("@CampaignKey", campaignKey)
            dr = d.ExecuteDataRow("sptCampaignGet")
            If d.Populated Then
                iMultipleSegments = u.OverrideNull(dr("MultipleSegments"), 0)
            End If

            d.RemoveParameters()
            d.AddParameter("@CampaignKey", campaignKey)
            dt = d.ExecuteDataTable("sptCampaignSegmentGetList")

            data.Add("MultipleSegments", iMultipleSegments)
            data.Add("segments", dt)

            Return setResponse
        End Function
        ''' <summary>
        ''' Lists all retainers of one client in the current company, with no filter on Active.
        ''' Active and GLCompanyKey are returned so the caller can filter. Title is also returned as
        ''' FormattedName for display lists.
        ''' </summary>
        Public Function getRetainerClientList(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response     ' Invalid company login - session expired

            Dim clientKey As Long
            Dim strSql As String = ""

            clientKey = u.OverrideBlank(parms("ClientKey"), 0, "")

            ' Both keys are typed Long before they are joined into the SQL, so only numbers are
            ' placed in the statement.
            strSql = "Select RetainerKey, Title, Title As FormattedName,"
            strSql = strSql & " GLCompanyKey,  Active from tRetainer (nolock) "
            strSql = strSql & " where CompanyKey = " & companyKey & " and ClientKey = " & clientKey

            d.RemoveParameters()
            Dim dt As DataTable
            dt = d.ExecuteDataTable(CommandType.Text, strSql)

            data.Add("retainers", dt)

            Return setResponse
        End Function

        ''' <summary>
        ''' Turns a status-change return code into a message. The offset is made positive and then
        ''' added, so a return of -12 with offset -10 gives -2 and the advance-billing message. Any
        ''' sum outside -1 to -5 returns an empty string.
        ''' </summary>
        Private Function getApprovalErrorMsg(ByVal errorNumber As Integer, ByVal errorOffset As Integer) As String

            Dim errorMsg As String = ""

            'since the error returend from the stored proc could have a negative value
            'we turn a negative parameter into a positive one
            If errorOffset < 0 Then errorOffset = -1 * errorOffset

            Select Case errorNumber + errorOffset
                Case -1
                    errorMsg = "The invoice is over applied."
                Case -2
                    errorMsg = "the advance billing application causes one of the invoices to be over applied"
                Case -3
                    errorMsg = "You cannot apply more than the total SALES amount of an advance billing"
                Case -4
                    errorMsg = "A credit invoice cannot be >= 0"
                Case -5
                    errorMsg = "This invoice cannot be < 0 because it has been applied to a credit invoice"
            End Select

            Return errorMsg

        End Function

        ''' <summary>
        ''' Moves an invoice to status 2 (submitted). It first reads the invoice and the approver
        ''' and submitter emails, and then changes the status. A return of -10 or below stops the
        ''' call with the mapped error and the unchanged status. Otherwise it logs the event and,
        ''' when the company preference is on, emails the approver.
        ''' </summary>
        Public Function submitForApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response     ' Invalid company login - session expired

            Dim o As New DBSession
            o.load("user", userKey)
            Dim invoiceKey As Long
            Dim projectKey As Long = 0
            Dim invoiceNumber As String = ""
            Dim clientID As String = ""
            Dim approverKey As Long

            invoiceKey = u.OverrideBlank(parms("InvoiceKey"), 0, "")

            Dim approverEmail As String = ""
            Dim submitterEmail As String = ""
            Dim dr As DataRow
            Dim errorMsg As String = ""
            ' If the invoice row is not found, the status reported on error stays at 1.
            Dim currStatus As Integer = 1

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", invoiceKey)
            dr = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
            If Not IsNothing(dr) Then
                invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "").Trim
                clientID = u.OverrideNull(dr("ClientID"), "")
                projectKey = u.OverrideNull(dr("ProjectKey"), 0)
                approverKey = u.OverrideNull(dr("ApprovedByKey"), 0)
                currStatus = u.OverrideNull(dr("InvoiceStatus"), 1)
            End If

            ' The emails are read before the status change because they are needed for the
            ' notification after it. An approver key of 0 gives an empty approver email, so no
            ' mail is sent.
            dr = f.GetUserRow(approverKey)
            If Not IsNothing(dr) Then approverEmail = u.OverrideNull(dr("Email"), "")

            dr = f.GetUserRow(userKey)
            If Not IsNothing(dr) Then submitterEmail = u.OverrideNull(dr("Email"), "")

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", invoiceKey)
            d.AddParameter("@Status", 2)
            d.AddParameter("@ApprovalComments", "")
            d.ExecNonQuery("sptInvoiceChangeStatus")
            ' For example, a return of -13 becomes -3 through getApprovalErrorMsg, so the error
            ' says more than the advance billing's sales amount was applied. The old status is
            ' returned so the client does not show the invoice as submitted.
            If d.ReturnValue <= -10 Then
                errorMsg = getApprovalErrorMsg(d.ReturnValue, -10)
                appendError(errorMsg, "row", "", "")
                data.Add("status", currStatus)
                Return setResponse
            End If

            f.LogEvent(o, "Client Invoice", invoiceKey, ACTION_SUBMITTED, projectKey, "Invoice " & invoiceNumber & " was submitted for approval", invoiceNumber, clientID)
            ' Mail goes out only when the preference is 1, the approver has an email, and that
            ' email differs from the submitter's. A submitter who approves their own invoice gets
            ' no message.
            If u.OverrideBlank(f.GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then
                Dim o_smtp As SMTP = New SMTP(companyKey)
                If approverEmail.Length > 0 Then
                    If approverEmail <> submitterEmail Then
                        Dim subject As String = ""
                        ' The invoice number is added to the subject only when the invoice has
                        ' one.
                        If invoiceNumber.Length > 0 Then subject = "A client invoice has been sent to you for your approval (" & invoiceNumber & ")" Else subject = "A client invoice has been sent to you for your approval"
                        With o_smtp
                            ' The body is built from the email_invoice page for this user, invoice
                            ' and company with Action=1. The message is sent only if that page
                            ' body was retrieved, so a failed fetch sends nothing and still
                            ' reports success.
                            If .GetBodyFromPage(o.CompanyKey, "billing", u.BuildLink("email_invoice.aspx", "UserKey=" & o.UserKey & "&InvoiceKey=" & invoiceKey & "&CompanyKey=" & o.CompanyKey & "&Action=1"), True, True) Then
                                .Subject = subject
                                .AddTo(u.OverrideNull(approverEmail), "")
                                .From = submitterEmail
                                .SendMail()
                            End If
                        End With
                    End If
                End If
            End If

            ' Status 2 and blank approval comments are returned to match the values just written
            ' to the invoice.
            data.Add("status", 2)
            data.Add("ApprovalComments", "")
            Return setResponse
        End Function

    End Class
End Namespace
