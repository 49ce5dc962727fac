' Saves a company record that the client sends as a single ASObject, spreading its fields over
' several stored-procedure calls on the shared DBCommand. The first call writes the core company
' row, and its return value becomes the key used by the accounting, credit-card and custom-field
' writes that follow. Before anything is written, the method checks whether a billable client's ID
' or name has changed, so it can rename the matching WebDAV folders after a successful save.
' Results go into the class-level response, and problems go to appendError. A SqlException during
' the main updates makes the method return -1.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace sales
Partial Public Class Company
    Inherits RemoteObjectHandler
    Implements IValidation


#Region "Save Functions"

    ''' <summary>
    ''' Returns the saved company key, or -1 when WebDAV option errors or a SqlException stop the
    ''' save. After a duplicate-ID result from the accounting procedure, it still goes on to the
    ''' credit-card and custom-field writes and returns the key.
    ''' </summary>
    Private Function updateCompany(ByVal val As ASObject) As Long
        Dim lngCompanyKey As Long
        Dim objFunctions As New Functions
        Dim DBSystem As New DBSession
        Dim strCCNumber As String

        ' DBSystem is loaded for the current user here and is used only when logging the "Created"
        ' event.
        DBSystem.Load("user", userKey, False)

        Try

            ' When BillableClient is absent, the flag comes from CustomerID. For example,
            ' CustomerID "C100" gives 1, and an empty CustomerID gives 0. The result is used both
            ' for the WebDAV check and for the @BillableClient parameter.
            Dim lngBillableClient As Short = OverrideNull(val.Item("BillableClient"), IIf(OverrideBlank(val.Item("CustomerID"), 0, "") = 0, 0, 1))
            Dim strCustomerID As String = OverrideBlank(val.Item("CustomerID"))
            Dim strCompanyName As String = OverrideBlank(val.Item("CompanyName"))
            Dim blnWebDAVSyncNeeded As Boolean = False
            Dim strWebDAVClientID As String = ""
            Dim strWebDAVCompanyName As String = ""
            Dim strWDClientID As String = ""
            Dim strWDCompanyName As String = ""

            ' The caller can set noWebDAV to skip the folder-sync check completely, and then
            ' blnWebDAVSyncNeeded stays False.
            If Not OverrideBlank(val.Item("noWebDAV"), False, "") Then
                If lngBillableClient = 1 And objFunctions.usingWebDAV(companyKey) Then
                    ' The stored row is read before any update, so the values captured here are
                    ' the ones that were in place before this save.
                    Dim rowThis As DataRow = objFunctions.GetCompanyRow(OverrideNull(val.Item("CompanyKey"), 0))
                    If rowThis IsNot Nothing Then
                        strWebDAVClientID = OverrideNull(rowThis("CustomerID"))
                        strWebDAVCompanyName = OverrideNull(rowThis("CompanyName"))
                        ' The old folder identifiers prefer the WebDavClientID and
                        ' WebDavCompanyName columns, and fall back to the stored CustomerID and
                        ' CompanyName. These old values are handed to clientChanged later.
                        strWDClientID = OverrideNull(rowThis("WebDavClientID"), strWebDAVClientID)
                        strWDCompanyName = OverrideNull(rowThis("WebDavCompanyName"), strWebDAVCompanyName)
                        ' A sync is flagged when either the stored client ID or the company name
                        ' differs from the submitted one. Renaming only the company, with the same
                        ' CustomerID, is enough.
                        If strWebDAVClientID <> strCustomerID Or strWebDAVCompanyName <> strCompanyName Then blnWebDAVSyncNeeded = True
                    End If
                    Dim shOptions As WebDAVServerOptions = objFunctions.GetWebDAVServerOptions(companyKey, 0)
                    ' This check comes after the server options are fetched and before any
                    ' database write, so returning -1 here leaves the company unchanged.
                    If errorsExist Then Return (-1)

                End If
            End If

            ' Parameters from an earlier command on the shared DBCommand are cleared first, and
            ' this happens again before every later command.
            DBCommand.RemoveParameters(False)
            DBCommand.AddParameter("@CompanyKey", SqlDbType.Int, 16, OverrideNull(val.Item("CompanyKey"), 0), 0, 0)
            DBCommand.AddParameter("@CompanyName", SqlDbType.VarChar, 200, DBValue(val.Item("CompanyName")), 0, 0)
            DBCommand.AddParameter("@SourceKey", SqlDbType.Int, 16, DBValue(val.Item("SourceKey"), 0), 0, 0)
            DBCommand.AddParameter("@CompanyTypeKey", SqlDbType.Int, 16, DBValue(val.Item("CompanyTypeKey"), 0), 0, 0)
            DBCommand.AddParameter("@PrimaryContact", SqlDbType.Int, 16, DBValue(val.Item("PrimaryContact"), 0), 0, 0)
            DBCommand.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            DBCommand.AddParameter("@Phone", SqlDbType.VarChar, 50, DBValue(val.Item("Phone")), 0, 0)
            DBCommand.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(val.Item("Fax")), 0, 0)
            DBCommand.AddParameter("@WebSite", SqlDbType.VarChar, 100, DBValue(val.Item("WebSite")), 0, 0)
            DBCommand.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideNull(val.Item("Active"), 1), 0, 0)
            DBCommand.AddParameter("@CMFolderKey", SqlDbType.Int, 16, DBValue(val.Item("CMFolderKey"), 0), 0, 0)
            DBCommand.AddParameter("@ContactOwnerKey", SqlDbType.Int, 16, DBValue(val.Item("ContactOwnerKey"), 0), 0, 0)
            DBCommand.AddParameter("@AccountManagerKey", SqlDbType.Int, 16, DBValue(val.Item("AccountManagerKey"), 0), 0, 0)
            DBCommand.AddParameter("@SalesPersonKey", SqlDbType.Int, 16, DBValue(val.Item("SalesPersonKey"), 0), 0, 0)
            ' The Text parameter's size is set to the length of the submitted comments.
            DBCommand.AddParameter("@Comments", SqlDbType.Text, Len(OverrideNull(val.Item("Comments"))), DBValue(val.Item("Comments")), 0, 0)
            DBCommand.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            DBCommand.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBValue(val.Item("DateConverted")))
            DBCommand.AddParameter("@CurrencyID", DBValue(val.Item("CurrencyID")), 0, 0)

            DBCommand.ExecNonQuery("sptCompanyUpdate")
            ' The procedure's return value is taken as the company key, and every later command
            ' keys off it. This also covers a new company, where the submitted CompanyKey was 0.
            lngCompanyKey = DBCommand.ReturnValue
            response.Add("CompanyKey", lngCompanyKey)

            ' The "Created" event is logged only when the submitted key was blank or 0, so updates
            ' to an existing company write no event.
            If OverrideBlank(val.Item("CompanyKey"), 0, "") = 0 Then objFunctions.LogEvent(DBSystem, "Company", lngCompanyKey, "Created", 0, "Company " & val.Item("CompanyName") & " was added", objFunctions.GetUserName(userKey), "", 0)


            ' The second procedure call holds the accounting, billing and vendor settings, keyed
            ' by the key returned above.
            DBCommand.RemoveParameters(False)
            DBCommand.AddParameter("@CompanyKey", lngCompanyKey, 0, 0)
            DBCommand.AddParameter("@OwnerCompanyKey", companyKey, 0, 0)
            DBCommand.AddParameter("@ParentCompanyKey", DBValue(val.Item("ParentCompanyKey"), 0), 0, 0)
            DBCommand.AddParameter("@ParentCompanyDivisionKey", DBValue(val.Item("ParentCompanyDivisionKey"), 0), 0, 0)
            DBCommand.AddParameter("@ParentCompany", OverrideNull(val.Item("ParentCompany"), 0), 0, 0)
            DBCommand.AddParameter("@CustomerID", DBValue(val.Item("CustomerID")), 0, 0)
            DBCommand.AddParameter("@BillableClient", lngBillableClient, 0, 0)
            DBCommand.AddParameter("@VendorID", DBValue(val.Item("VendorID")), 0, 0)
            ' When Vendor is absent, it is derived from VendorID in the same way BillableClient is
            ' derived from CustomerID: a non-empty VendorID gives 1.
            DBCommand.AddParameter("@Vendor", OverrideNull(val.Item("Vendor"), IIf(OverrideBlank(val.Item("VendorID"), "") = "", 0, 1)), 0, 0)
            DBCommand.AddParameter("@DefaultSalesAccountKey", DBValue(val.Item("DefaultSalesAccountKey"), 0), 0, 0)
            DBCommand.AddParameter("@DefaultExpenseAccountKey", DBValue(val.Item("DefaultExpenseAccountKey"), 0), 0, 0)
            DBCommand.AddParameter("@DefaultAPAccountKey", DBValue(val.Item("DefaultAPAccountKey"), 0), 0, 0)
            DBCommand.AddParameter("@GetRateFrom", OverrideNull(val.Item("GetRateFrom"), 1), 0, 0)
            DBCommand.AddParameter("@TimeRateSheetKey", DBValue(val.Item("TimeRateSheetKey"), 0), 0, 0)
            DBCommand.AddParameter("@HourlyRate", OverrideNull(val.Item("HourlyRate"), 0, 4), 0, 0)
            DBCommand.AddParameter("@GetMarkupFrom", OverrideNull(val.Item("GetMarkupFrom"), 1), 0, 0)
            DBCommand.AddParameter("@ItemRateSheetKey", DBValue(val.Item("ItemRateSheetKey"), 0), 0, 0)
            DBCommand.AddParameter("@ItemMarkup", OverrideNull(val.Item("ItemMarkup"), 0, 4), 0, 0)
            DBCommand.AddParameter("@IOCommission", OverrideNull(val.Item("IOCommission"), 0, 4), 0, 0)
            DBCommand.AddParameter("@BCCommission", OverrideNull(val.Item("BCCommission"), 0, 4), 0, 0)
            DBCommand.AddParameter("@DefaultTeamKey", DBValue(val.Item("DefaultTeamKey"), 0), 0, 0)
            DBCommand.AddParameter("@Type1099", DBValue(OverrideBlank(val.Item("Type1099"), 0, ""), 0), 0, 0)
            DBCommand.AddParameter("@Box1099", DBValue(val.Item("Box1099")), 0, 0)
            DBCommand.AddParameter("@FATCAFilingRequirement", OverrideNull(val.Item("FATCAFilingRequirement"), 0), 0, 0)
            ' The entered EIN is sent only when it is marked as updated (EINNumberUpdated is
            ' treated as 1 when absent) and it does not start with six asterisks. A masked value
            ' such as "******1234" sends EINNumberHidden instead.
            If OverrideNull(val.Item("EINNumberUpdated"), 1) = 1 And Not OverrideBlank(val.Item("EINNumber")).StartsWith("******") Then
                DBCommand.AddParameter("@EINNumber", DBValue(val.Item("EINNumber")), 0, 0)
            Else
                DBCommand.AddParameter("@EINNumber", DBValue(val.Item("EINNumberHidden")), 0, 0)
            End If
            DBCommand.AddParameter("@NextProjectNum", OverrideNull(val.Item("NextProjectNum"), 1), 0, 0)
            DBCommand.AddParameter("@NextCampaignNum", OverrideNull(val.Item("NextCampaignNum"), 1), 0, 0)
            DBCommand.AddParameter("@SalesTaxKey", DBValue(val.Item("SalesTaxKey"), 0), 0, 0)
            DBCommand.AddParameter("@SalesTax2Key", DBValue(val.Item("SalesTax2Key"), 0), 0, 0)
            DBCommand.AddParameter("@VendorSalesTaxKey", DBValue(val.Item("VendorSalesTaxKey"), 0), 0, 0)
            DBCommand.AddParameter("@VendorSalesTax2Key", DBValue(val.Item("VendorSalesTax2Key"), 0), 0, 0)
            DBCommand.AddParameter("@TermsPercent", OverrideNull(val.Item("TermsPercent"), 0, 3), 0, 0)
            DBCommand.AddParameter("@TermsDays", OverrideNull(val.Item("TermsDays"), 0), 0, 0)
            DBCommand.AddParameter("@TermsNet", OverrideNull(val.Item("TermsNet"), 0), 0, 0)
            DBCommand.AddParameter("@InvoiceTemplateKey", DBValue(val.Item("InvoiceTemplateKey"), 0), 0, 0)
            DBCommand.AddParameter("@EstimateTemplateKey", DBValue(val.Item("EstimateTemplateKey"), 0), 0, 0)
            DBCommand.AddParameter("@ClientDownloaded", OverrideNull(val.Item("ClientDownloaded"), 0), 0, 0)
            DBCommand.AddParameter("@VendorDownloaded", OverrideNull(val.Item("VendorDownloaded"), 0), 0, 0)
            DBCommand.AddParameter("@IOBillAt", OverrideNull(val.Item("IOBillAt"), 0), 0, 0)
            DBCommand.AddParameter("@BCBillAt", OverrideNull(val.Item("BCBillAt"), 0), 0, 0)
            DBCommand.AddParameter("@PaymentTermsKey", DBValue(val.Item("PaymentTermsKey"), 0), 0, 0)
            DBCommand.AddParameter("@DefaultARLineFormat", DBValue(OverrideNull(val.Item("DefaultARLineFormat"), -1), -1), 0, 0)
            DBCommand.AddParameter("@DefaultFFLineFormat", OverrideBlank(val.Item("DefaultFFLineFormat"), 0, ""), 0, 0)
            DBCommand.AddParameter("@DefaultMemo", DBValue(val.Item("DefaultMemo")), 0, 0)
            DBCommand.AddParameter("@DefaultRetainerKey", DBValue(val.Item("DefaultRetainerKey"), 0), 0, 0)
            DBCommand.AddParameter("@DefaultBillingMethod", OverrideNull(val.Item("DefaultBillingMethod"), 1), 0, 0)
            DBCommand.AddParameter("@OneInvoicePer", OverrideBlank(val.Item("OneInvoicePer"), 0, ""), 0, 0)
            DBCommand.AddParameter("@DefaultExpensesNotIncluded", OverrideNull(val.Item("DefaultExpensesNotIncluded"), 0), 0, 0)
            DBCommand.AddParameter("@OnHold", OverrideNull(val.Item("OnHold"), 0), 0, 0)
            DBCommand.AddParameter("@Overhead", OverrideNull(val.Item("Overhead"), 0), 0, 0)
            DBCommand.AddParameter("@OverheadVendor", OverrideNull(val.Item("OverheadVendor"), 0), 0, 0)
            DBCommand.AddParameter("@GLCompanyKey", DBValue(val.Item("GLCompanyKey"), 0), 0, 0)
            DBCommand.AddParameter("@OfficeKey", DBValue(val.Item("OfficeKey"), 0), 0, 0)
            DBCommand.AddParameter("@DBA", DBValue(val.Item("DBA")), 0, 0)
            DBCommand.AddParameter("@LayoutKey", DBValue(val.Item("LayoutKey"), 0), 0, 0)
            DBCommand.AddParameter("@CCPayeeName", DBValue(val.Item("CCPayeeName")), 0, 0)
            DBCommand.AddParameter("@DefaultAPApproverKey", DBValue(val.Item("DefaultAPApproverKey"), 0), 0, 0)
            DBCommand.AddParameter("@BillingName", SqlDbType.VarChar, 200, DBValue(val.Item("BillingName")), 0, 0)
            DBCommand.AddParameter("@CCAccepted", OverrideNull(val.Item("CCAccepted"), 0), 0, 0)
            DBCommand.AddParameter("@AlternatePayerKey", DBValue(val.Item("AlternatePayerKey"), 0), 0, 0)
            DBCommand.AddParameter("@UseDBAForPayment", OverrideNull(val.Item("UseDBAForPayment"), 0), 0, 0)
            DBCommand.AddParameter("@OnePaymentPerVoucher", OverrideNull(val.Item("OnePaymentPerVoucher"), 0), 0, 0)
            DBCommand.AddParameter("@BillingManagerKey", DBValue(val.Item("BillingManagerKey"), 0), 0, 0)
            DBCommand.AddParameter("@BillingBase", OverrideBlank(val.Item("BillingBase"), 0, ""), 0, 0)
            DBCommand.AddParameter("@BillingAdjPercent", OverrideBlank(val.Item("BillingAdjPercent"), 0, "", 2), 0, 0)
            DBCommand.AddParameter("@BillingAdjBase", OverrideBlank(val.Item("BillingAdjBase"), 0, ""), 0, 0)
            DBCommand.AddParameter("@CurrencyID", DBValue(val.Item("CurrencyID")), 0, 0)
            DBCommand.AddParameter("@BillingEmailContact", DBValue(val.Item("BillingEmailContact"), 0), 0, 0)
            DBCommand.AddParameter("@TitleRateSheetKey", DBValue(val.Item("TitleRateSheetKey"), 0), 0, 0)
            DBCommand.AddParameter("@EmailCCToAddress", DBValue(val.Item("EmailCCToAddress")), 0, 0)
            DBCommand.AddParameter("@CCAccountKey", DBValue(val.Item("CCAccountKey"), 0), 0, 0)
            DBCommand.AddParameter("@LockLaborRate", OverrideNull(val.Item("LockLaborRate"), 0), 0, 0)
            DBCommand.AddParameter("@LockMarkupFrom ", OverrideNull(val.Item("LockMarkupFrom"), 0), 0, 0)
            DBCommand.AddParameter("@VCardAccepted", OverrideNull(val.Item("VCardAccepted"), 0), 0, 0)
            DBCommand.AddParameter("@DefaultARAccountKey", DBValue(val.Item("DefaultARAccountKey"), 0), 0, 0)

            ' Bank numbers are encrypted only when they are non-empty. An empty string is passed
            ' through unchanged.
            Dim accountNumber As String = OverrideBlank(val.Item("BankAccountNumber"), "")
            Dim routingNumber As String = OverrideBlank(val.Item("BankRoutingNumber"), "")

            If routingNumber.Length > 0 Then routingNumber = Encrypt(routingNumber, True, False, False)
            If accountNumber.Length > 0 Then accountNumber = Encrypt(accountNumber, True, False, False)

            DBCommand.AddParameter("@BankAccountNumber", accountNumber, 0, 0)
            DBCommand.AddParameter("@BankRoutingNumber", routingNumber, 0, 0)
            DBCommand.AddParameter("@BankAccountName", DBValue(val.Item("BankAccountName")), 0, 0)

            DBCommand.AddParameter("@AllTrackBudgetTasksOnInvoice ", OverrideNull(val.Item("AllTrackBudgetTasksOnInvoice"), 0), 0, 0)
            DBCommand.AddParameter("@ProjectColor", DBValue(val.Item("ProjectColor")), 0, 0)
            DBCommand.AddParameter("@IncludeRetainerOnClientWorksheet", OverrideBlank(val.Item("IncludeRetainerOnClientWorksheet"), 0, ""), 0, 0)
            ' A negative return value from this procedure signals a duplicate identifier, and is
            ' translated into user-facing errors below.
            DBCommand.ExecNonQuery("sptCompanyUpdateAccountingInfo")

            If DBCommand.ReturnValue < 0 Then
                ' Only -1 (duplicate client ID) and -2 (duplicate vendor ID) have messages. Any
                ' other negative value reaches neither this branch's errors nor the notification
                ' and sync branch below.
                Select Case DBCommand.ReturnValue
                    Case -1
                        appendError("This client ID already exists. Please choose a different Client ID.", "row", "", "")
                    Case -2
                        appendError("This Vendor ID already exists. Please choose a different Vendor ID.", "row", "", "")
                End Select
            Else


                ' A blank UserName in parms is filled in from the user key before the
                ' notifications read it.
                If OverrideBlank(parms.Item("UserName")).Trim.Length = 0 Then
                    parms.Item("UserName") = objFunctions.GetUserName(userKey)
                End If
                If sendNotifications Then
                    ' A new-client notice needs currentIsClient 0 and an explicit BillableClient
                    ' of 1 in the input. A flag derived only from CustomerID (lngBillableClient)
                    ' does not trigger it.
                    If OverrideNull(val.Item("currentIsClient"), 0) = 0 And OverrideNull(val.Item("BillableClient"), 0) = 1 Then
                        objFunctions.NotifyNewClient(companyKey, parms.Item("UserEmail"), parms.Item("UserName"), OverrideNull(val.Item("CompanyName")), DBValue(val.Item("CustomerID")), OverrideNull(parms.Item("ClientLabel"), "Client"), parms.Item("Culture"))
                    End If

                    ' The vendor notice uses the explicit Vendor value in the same way. A Vendor
                    ' flag derived from VendorID does not send it.
                    If OverrideNull(val.Item("currentIsVendor"), 0) = 0 And OverrideNull(val.Item("Vendor"), 0) = 1 Then
                        objFunctions.NotifyNewVendor(companyKey, parms.Item("UserEmail"), OverrideNull(parms.Item("UserName")), OverrideNull(val.Item("CompanyName")), DBValue(val.Item("VendorID")), parms.Item("Culture"))
                    End If
                End If

                If blnWebDAVSyncNeeded Then

                    ' These default to the submitted ID and name, and are replaced by the folder
                    ' values that sptCompanyWebDavSafeFolders returns, when it returns a row.
                    Dim strWebDAVClientIDNow As String = strCustomerID
                    Dim strWebDAVCompanyNameNow As String = strCompanyName

                    DBCommand.RemoveParameters(False)
                    DBCommand.AddParameter("@CompanyKey", lngCompanyKey, 0, 0)
                    ' This runs only after the accounting update succeeded, so the folder values
                    ' reflect the saved company.
                    Dim rowThis As DataRow = DBCommand.ExecuteDataRow("sptCompanyWebDavSafeFolders")
                    If rowThis IsNot Nothing Then
                        strWebDAVClientIDNow = OverrideNull(rowThis("WebDavClientID"))
                        strWebDAVCompanyNameNow = OverrideNull(rowThis("WebDavCompanyName"))
                    End If

                    ' clientChanged receives the old and new client IDs and names. Any exception
                    ' it raises is caught and discarded, so a folder failure leaves the saved
                    ' company and the method's result unchanged.
                    Try
                        Dim objWebDAV As New GALTEVIO.Framework.WebDAV(Me.userKey, Me.companyKey, HttpContext.Current.Server, Nothing, "")
                        objWebDAV.clientChanged(strWDClientID, strWebDAVClientIDNow, strWDCompanyName, strWebDAVCompanyNameNow)

                    Catch ex As Exception

                    End Try


                End If

            End If

        Catch ex As SqlClient.SqlException
            ' Only SqlException is handled here. The message is recorded as a row error and -1 is
            ' returned, which skips the credit-card and custom-field writes. Other exception types
            ' propagate to the caller.
            Debug.WriteLine(ex.Message)
            appendError(ex.Message, "row", "", "")
            Return (-1)
        End Try

        ' AccountUpdate reports whatever ReturnValue DBCommand holds at this point, which depends
        ' on which commands ran last inside the Try.
        response.Add("AccountUpdate", DBCommand.ReturnValue)

        ' The credit-card section runs after the Try block. It is reached whether or not the
        ' accounting procedure reported a duplicate ID.
        strCCNumber = OverrideBlank(val.Item("CCNumber"))
        If strCCNumber.Length > 0 Then
            ' A number containing any asterisk is reduced to the single marker "*" and is not
            ' encrypted, so a masked number echoed back by the client is never encrypted and
            ' passed as a card number.
            If strCCNumber.IndexOf("*") >= 0 Then
                strCCNumber = "*"
            Else
                strCCNumber = Encrypt(strCCNumber, True, False, False)
            End If
        End If
        DBCommand.RemoveParameters(False)
        DBCommand.AddParameter("@CompanyKey", lngCompanyKey, 0, 0)
        DBCommand.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(val.Item("CardHolderName")), 0, 0)
        ' An empty card number stays empty and is passed through DBValue like the other optional
        ' card fields.
        DBCommand.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(strCCNumber), 0, 0)
        DBCommand.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(val.Item("ExpMonth")), 0, 0)
        DBCommand.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(val.Item("ExpYear")), 0, 0)
        DBCommand.AddParameter("@CVV", SqlDbType.VarChar, 10, DBValue(val.Item("CVV")), 0, 0)
        DBCommand.ExecNonQuery("sptCompanyUpdateCC")
        response.Add("CreditCardUpdate", DBCommand.ReturnValue)

        ' The custom field key is written only when the caller sets UpdateCustomFieldKey to 1. It
        ' uses a direct parameterized UPDATE on tCompany instead of a stored procedure.
        If OverrideBlank(val.Item("UpdateCustomFieldKey"), 0, "") = 1 Then
            DBCommand.RemoveParameters(False)
            DBCommand.AddParameter("@CustomFieldKey", OverrideBlank(val.Item("CustomFieldKey"), 0, ""), 0, 0)
            DBCommand.AddParameter("@CompanyKey", lngCompanyKey, 0, 0)
            DBCommand.ExecNonQuery(CommandType.Text, "Update tCompany Set CustomFieldKey = @CustomFieldKey Where CompanyKey = @CompanyKey", True)
        End If
        ' The same key is returned that was added to response as CompanyKey after the first
        ' procedure call.
        Return lngCompanyKey
    End Function

#End Region


End Class
End Namespace
