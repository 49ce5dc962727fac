' Serves remote calls for a company administration and billing screen. Most public functions take
' an ASObject request, run initRequest and often a hasRight check, read their inputs from parms,
' fill data and return setResponse. Most of the work goes through d as named stored procedures,
' and the parameters are cleared with RemoveParameters before each call. Lock, unlock, backup,
' performance and user-import calls follow a shared path: they find the company with GetData and
' its host with GetServerInfo, build a small XML Request document, post it to the hosting site,
' and for locks and imports then record the result locally. ValidateCompanyInfo and SafeKeyList
' guard the update paths, and most failures are caught and reported as appendError codes.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Net
Imports System.XML
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.HTTPService
Imports MELVOTRO.Modules.JaldeLio

Namespace WJAPP.Modules.JaldeLio
''' <summary>
''' Inherits RemoteObjectHandler; initRequest, parms, data, d, u, hasRight, appendError,
''' setResponse, userKey and companyKey are used throughout but declared outside this class.
''' </summary>
Public Class CompanyX : Inherits RemoteObjectHandler
  ''' <summary>
  ''' Read-only alias that returns f; loadCompany uses it to reach logAppHistory.
  ''' </summary>
  Private ReadOnly Property al As GALTEVIO.Framework.Functions
    Get
      Return f
    End Get
  End Property
#Region "Load"
  Public Function loadAddModule(ByVal request As ASObject) As ASObject
    ' initRequest must succeed before parms, data or d are touched; when it fails, the response it
    ' has already built is returned unchanged.
    If Not initRequest(request, True) Then Return response
    ' Both setup rights go to hasRight as one comma list. On success, packageSetup receives a list
    ' that also adds userpasswords, and nothing else is loaded.
    If Not hasRight("bill_companysetup,bill_companysetupedit") Then Return setResponseAccessDenied
    packageSetup(data,,"bill_companysetup,bill_companysetupedit,userpasswords")
    Return setResponse
  End Function

  ''' <summary>
  ''' Packages the dashboard setup only while loaded("loaded") is false, so a client that reports it
  ''' already holds the setup gets just the bare response.
  ''' </summary>
  Public Function loadDashboard(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not loaded("loaded") Then
      packageSetup(data, , "bill_companysetupedit,bill_getlatestcompanies")
    End If

    Return setResponse
  End Function

  ''' <summary>
  ''' Runs sptCompanySearch with the client's search text and section, each passed through
  ''' u.DBValue, and returns the matching rows under results.
  ''' </summary>
  Public Function dashSearch(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@SearchText", u.DBValue(parms.item("searchText")))
    d.AddParameter("@SearchType", u.DBValue(parms.item("Section")))
    data.item("results") = d.ExecuteDataTable("sptCompanySearch")
    Return setResponse
  End Function

  ''' <summary>
  ''' Builds a blank company for the new-company form without writing anything. The current user
  ''' becomes CurrentOwnerKey, Active starts at 1, and an empty init object is sent beside it.
  ''' saveNewCompany is what later persists the record.
  ''' </summary>
  Public Function newCompany(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim comp As New ASObject
    comp.item("CurrentOwnerKey") = userKey
    comp.item("Active") = 1
    data.item("company") = comp
    data.item("init") = New ASObject
    Return setResponse
  End Function

  ''' <summary>
  ''' Applies one or both owner changes to many companies in a single UPDATE. Each assignment joins
  ''' the SET list only when its change flag is 1. keys is a comma list that SafeKeyList reduces to
  ''' tokens parsing as Long. Example: changePrimarySupport 1 with PrimarySupportKey 8,
  ''' changePrimaryScheduler 0 and keys "4, 9" gives Update tCompany Set PrimarySupportKey = 8 Where
  ''' CompanyKey in (4,9).
  ''' </summary>
  Public Function updateMultiple(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied
    Dim options As ASObject = parms.item("options")
    Dim keys As String = u.OverrideBlank(parms.Item("keys"))
    Dim sSql As String = ""
    Dim sSql2 As String = ""
    If u.OverrideBlank(options.item("changePrimarySupport"), 0) = 1 Then
      If sSql2.Length > 0 Then sSql2 = sSql2 & ", "
      sSql2 = sSql2 & " PrimarySupportKey = " & u.OverrideBlank(options.item("PrimarySupportKey"), 0, "")
    End If
    If u.OverrideBlank(options.item("changePrimaryScheduler"), 0) = 1 Then
      ' The separator is added only when the support assignment is already present, so both
      ' changes together read "PrimarySupportKey = a,  PrimarySchedulerKey = b" and a single
      ' change carries no leading comma.
      If sSql2.Length > 0 Then sSql2 = sSql2 & ", "
      sSql2 = sSql2 & " PrimarySchedulerKey = " & u.OverrideBlank(options.item("PrimarySchedulerKey"), 0, "")
    End If
    ' An empty SET list means neither flag was on; the UPDATE is skipped and the call still
    ' returns success with nothing changed.
    If sSql2.Length > 0 Then
      sSql = "Update tCompany Set " & sSql2 & " Where CompanyKey in (" & SafeKeyList(keys) & ")"
      d.execNonQuery(CommandType.Text, sSql)
    End If

    Return setResponse
  End Function

  ''' <summary>
  ''' Returns one company for the edit form, together with the form state and the rights listed.
  ''' After sptCompanyGet, a level-billed company gets its per-level user summary merged into the
  ''' same record. The card number is then revealed or blanked according to the caller's rights, and
  ''' the view is written to app history.
  ''' </summary>
  Public Function loadCompany(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response

    ' load up the entity form state
    packageSetup(data, "CompanyEditFormState", "company_delete,reportsdesign,bill_companyremoteaccess,editOtherCompanies,bill_companysetupedit,bill_invoiceresearch,bill_invoicing,bill_companysetupdelete,bill_invoicingedit,bill_companysetup,bill_companyclientcontractid")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    Dim company As ASObject = d.ExecuteASObject("sptCompanyGet")
    data.Item("company") = company
    ' Get summary counts for company
    If u.OverrideBlank(company.Item("LevelBilling"), 0) > 0 Then
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", parms.item("companyKey"))
      ' The summary row is converted with getASObjectFromDataRow and handed to mergeASObjects
      ' together with data("company"), the object stored just above, so the counts travel on the
      ' record sent back.
      u.mergeASObjects(u.getASObjectFromDataRow(d.ExecuteDataRow("sptCompanyLevelUserSummary")), data.Item("company"))
    End If

    ' A non-empty stored card number goes through u.Decrypt only for callers holding
    ' bill_invoiceresearch; everyone else receives an empty string. DBNull and empty values are
    ' left as they are. updateCompanyCCDetails stores the number through u.Encrypt.
    If Not IsDBNull(data.Item("company")("CCNumber")) AndAlso data.Item("company")("CCNumber") <> "" Then
      If hasRight("bill_invoiceresearch") Then
        data.Item("company")("CCNumber") = u.Decrypt(data.Item("company")("CCNumber"))
      Else
        data.Item("company")("CCNumber") = ""
      End If
    End If
    ' Logs the view with the caller's companyKey and userKey, the requested key and the company's
    ' name. CompanyName.ToString is read from the loaded record, so this line expects
    ' sptCompanyGet to have returned a company.
    al.logAppHistory(companyKey, userKey, "Company", "jaldelio.company.edit", parms.Item("companyKey"), data.Item("company")("CompanyName").ToString)
    Return setResponse

  End Function

  ''' <summary>
  ''' Checks a company's address with the AvalaraAvaTax helper and saves nothing. The seven address
  ''' fields are copied under lower-case keys and passed to resolveAddress. On failure the client
  ''' gets error as "message - detail"; otherwise it gets the first validated address, if one
  ''' exists.
  ''' </summary>
  Public Function validateAddress(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim company As ASObject = parms.item("company")
    Dim address As ASObject = New ASObject
    Dim taxRequest As AvalaraAvaTax
    Dim taxResp As AvaTaxResponse
    address.item("address1") = company.item("Address1")
    address.item("address2") = company.item("Address2")
    address.item("address3") = company.item("Address3")
    address.item("city") = company.item("City")
    address.item("state") = company.item("State")
    address.item("postalCode") = company.item("PostalCode")
    address.item("country") = company.item("Country")

    taxRequest = New AvalaraAvaTax
    taxResp = New AvaTaxResponse(Nothing)

    taxResp = taxRequest.resolveAddress(address)
    If taxResp.hasError Then
      data.item("error") = taxResp.errorMessage & " - " & taxResp.errorDetailDescription
    Else
      ' Only the first candidate in validatedAddresses is returned. When the response carries no
      ' such list, neither error nor validatedAddress is set, and the client receives an empty
      ' result.
      If taxResp.resp("validatedAddresses") IsNot Nothing Then
        data.item("validatedAddress") = taxResp.resp("validatedAddresses")(0)
      End If
    End If
    Return setResponse
  End Function

  ''' <summary>
  ''' Saves the full company edit form through sptCompanyUpdate, but only after ValidateCompanyInfo
  ''' passes. When validation fails, its appendError code is the whole answer and nothing is
  ''' written. Any exception raised while saving becomes -401.
  ''' </summary>
  Public Function updateCompanyDetails(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied

    ' The form arrives as one nested company object, unlike saveNewCompany, which reads the same
    ' fields directly from the top level of parms.
    Dim company As ASObject = parms.item("company")

    If ValidateCompanyInfo(company) = True Then
      Try
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", u.DBValue(company.item("CompanyKey"), 0))
        d.AddParameter("@HostedKey", u.DBValue(company.item("HostedKey"), 0))
        d.AddParameter("@SiteName", u.DBValue(company.item("SiteName")))
        d.AddParameter("@Client_ContractID", u.DBValue(company.item("Client_ContractID")))
        d.AddParameter("@CompanyName", u.DBValue(company.item("CompanyName")))
        d.AddParameter("@ContactName", u.DBValue(company.item("ContactName")))
        d.AddParameter("@ContactEmail", u.DBValue(company.item("ContactEmail")))
        d.AddParameter("@Address1", u.DBValue(company.item("Address1")))
        d.AddParameter("@Address2", u.DBValue(company.item("Address2")))
        d.AddParameter("@Address3", u.DBValue(company.item("Address3")))
        d.AddParameter("@City", u.DBValue(company.item("City")))
        d.AddParameter("@State", u.DBValue(company.item("State")))
        d.AddParameter("@PostalCode", u.DBValue(company.item("PostalCode")))
        d.AddParameter("@Country", u.DBValue(company.item("Country")))
        d.AddParameter("@Active", u.DBValue(company.item("Active")))
        d.AddParameter("@Comments", u.DBValue(company.item("Comments")))
        d.AddParameter("@SupportComments", u.DBValue(company.item("SupportComments")))
        d.AddParameter("@RemoteAccessComments", u.DBValue(company.item("RemoteAccessComments")))
        d.AddParameter("@MinUsers", u.DBValue(company.item("MinUsers")))
        d.AddParameter("@CostPerUser", u.DBValue(company.item("CostPerUser")))
        d.AddParameter("@SupportPerUser", u.DBValue(company.item("SupportPerUser")))
        d.AddParameter("@AffiliateKey", u.DBValue(company.item("AffiliateKey")))
        d.AddParameter("@PrimarySupportKey", u.DBValue(company.item("PrimarySupportKey"), 0))
        d.AddParameter("@PrimarySchedulerKey", u.DBValue(company.item("PrimarySchedulerKey"), 0))
        d.AddParameter("@StartBillingOn", u.DBValue(company.item("StartBillingOn")))
        d.AddParameter("@EndBillingOn", u.DBValue(company.item("EndBillingOn")))
        d.AddParameter("@LoginID", u.DBValue(company.item("LoginID")))
        d.AddParameter("@Password", u.DBValue(company.item("Password")))
        d.AddParameter("@InstalledReleaseKey", u.DBValue(company.item("InstalledReleaseKey"), 0))
        d.AddParameter("@IPAddress", u.DBValue(company.item("IPAddress")))
        d.AddParameter("@RegisteredUsers", u.DBValue(company.item("RegisteredUsers")))
        d.AddParameter("@RegisteredCreativeUsers", u.DBValue(company.item("RegisteredCreativeUsers")))
        d.AddParameter("@RegisteredFreelanceUsers", u.DBValue(company.item("RegisteredFreelanceUsers")))
        d.AddParameter("@PurchasedStorage", u.DBValue(company.item("PurchasedStorage")))
        d.AddParameter("@PurchasedStorageCost", u.DBValue(company.item("PurchasedStorageCost")))
        d.AddParameter("@ReasonToLeaveKey", u.DBValue(company.item("ReasonToLeaveKey"), 0))
        d.AddParameter("@LeaveComments", u.DBValue(company.item("LeaveComments")))
        d.AddParameter("@ServerKey", u.DBValue(company.item("ServerKey"), 0))
        d.AddParameter("@NumberOfCompanies", u.DBValue(company.item("NumberOfCompanies")))
        d.AddParameter("@CheckAdminSite", u.DBValue(company.item("CheckAdminSite")))
        d.AddParameter("@StopWorkingDate", u.DBValue(company.item("StopWorkingDate")))
        d.AddParameter("@Domain", u.DBValue(company.item("Domain")))
        d.AddParameter("@OnHold", u.DBValue(company.item("OnHold")))
        d.AddParameter("@OnHoldComments", u.DBValue(company.item("OnHoldComments")))
        d.AddParameter("@MainPhone", u.DBValue(company.item("MainPhone")))
        d.AddParameter("@EndServiceOn", u.DBValue(company.item("EndServiceOn")))
        d.AddParameter("@AnnualInvoice", u.DBValue(company.item("AnnualInvoice")))
        d.AddParameter("@AnnualPaymentRequired", u.DBValue(company.item("AnnualPaymentRequired")))
        d.AddParameter("@AnnualInvoiceStartDate", u.DBValue(company.item("AnnualInvoiceStartDate")))
        ' The client field SupportLevelKey feeds the @SupportLevel parameter; saveNewCompany uses
        ' the same mapping.
        d.AddParameter("@SupportLevel", u.DBValue(company.item("SupportLevelKey")))
        d.AddParameter("@SupportInvoiceStartDate", u.DBValue(company.item("SupportInvoiceStartDate")))
        d.AddParameter("@SupportInvoiceFreq", u.DBValue(company.item("SupportInvoiceFreq")))
        d.AddParameter("@NumberOfMonths", u.DBValue(company.item("NumberOfMonths")))
        d.AddParameter("@LastAnnualInvoiceDate", u.DBValue(company.item("LastAnnualInvoiceDate")))
        d.AddParameter("@LastSupportInvoiceDate", u.DBValue(company.item("LastSupportInvoiceDate")))
        d.AddParameter("@OriginalNumOfRegUsers", u.DBValue(company.item("OriginalNumOfRegUsers")))
        d.AddParameter("@NumOfFreeRegUsers", u.DBValue(company.item("NumOfFreeRegUsers")))
        d.AddParameter("@OriginalAnnualSMAAmount", u.DBValue(company.item("OriginalAnnualSMAAmount")))
        d.AddParameter("@AnnualSMAAmountLevel0", u.DBValue(company.item("AnnualSMAAmountLevel0")))
        d.AddParameter("@AnnualSMAAmountLevel1", u.DBValue(company.item("AnnualSMAAmountLevel1")))
        d.AddParameter("@AnnualSMAAmountLevel2", u.DBValue(company.item("AnnualSMAAmountLevel2")))
        d.AddParameter("@LastSMAGenerated", u.DBValue(company.item("LastSMAGenerated")))
        d.AddParameter("@NewPurchasesComments", u.DBValue(company.item("NewPurchasesComments")))
        d.AddParameter("@CustomInvoice", u.DBValue(company.item("CustomInvoice")))
        d.AddParameter("@CustomInvoiceStartDate", u.DBValue(company.item("CustomInvoiceStartDate")))
        d.AddParameter("@NextCustomInvoiceDate", u.DBValue(company.item("NextCustomInvoiceDate")))
        d.AddParameter("@CustomNumOfMonths", u.DBValue(company.item("CustomNumOfMonths")))
        d.AddParameter("@TestAccount", u.DBValue(company.item("TestAccount")))
        d.AddParameter("@MarComm", u.DBValue(company.item("MarComm")))
        d.AddParameter("@AdditionalStorageEndDate", u.DBValue(company.item("AdditionalStorageEndDate")))
        d.AddParameter("@SendPaidInvoice", u.DBValue(company.item("SendPaidInvoice")))
        d.AddParameter("@NumberOfBlocks", u.DBValue(company.item("NumberOfBlocks")))
        d.AddParameter("@BlockStorageStartDate", u.DBValue(company.item("BlockStorageStartDate")))
        d.AddParameter("@BlockStorageEndDate", u.DBValue(company.item("BlockStorageEndDate")))
        d.AddParameter("@StorageIncluded", u.DBValue(company.item("StorageIncluded")))
        d.AddParameter("@ContractUpdated", u.DBValue(company.item("ContractUpdated")))
        d.AddParameter("@LevelBilling", u.DBValue(company.item("LevelBilling")))
        d.AddParameter("@Level0MinimumUsers", u.DBValue(company.item("Level0MinimumUsers")))
        d.AddParameter("@Level0CostPerUser", u.DBValue(company.item("Level0CostPerUser")))
        d.AddParameter("@Level0SupportPerUser", u.DBValue(company.item("Level0SupportPerUser")))
        d.AddParameter("@Level1OriginalNumOfUsers", u.DBValue(company.item("Level1OriginalNumOfUsers")))
        d.AddParameter("@Level1MinimumUsers", u.DBValue(company.item("Level1MinimumUsers")))
        d.AddParameter("@Level1CostPerUser", u.DBValue(company.item("Level1CostPerUser")))
        d.AddParameter("@Level1SupportPerUser", u.DBValue(company.item("Level1SupportPerUser")))
        d.AddParameter("@Level2OriginalNumOfUsers", u.DBValue(company.item("Level2OriginalNumOfUsers")))
        d.AddParameter("@Level2MinimumUsers", u.DBValue(company.item("Level2MinimumUsers")))
        d.AddParameter("@Level2CostPerUser", u.DBValue(company.item("Level2CostPerUser")))
        d.AddParameter("@Level2SupportPerUser", u.DBValue(company.item("Level2SupportPerUser")))
        d.AddParameter("@AnnualPaymentType", u.DBValue(company.item("AnnualPaymentType")))
        d.AddParameter("@DataPlanOnly", u.DBValue(company.item("DataPlanOnly")))
        d.AddParameter("@LocalHostedAsInstalled", u.DBValue(company.item("LocalHostedAsInstalled")))
        d.AddParameter("@TaxExempt", u.DBValue(company.item("TaxExempt")))
        d.AddParameter("@TaxExemptionExpires", u.DBValue(company.item("TaxExemptionExpires")))
        d.AddParameter("@TaxExemptionExpiresOverride", u.DBValue(company.item("TaxExemptionExpiresOverride")))
        d.AddParameter("@TaxExemptionReasonCode", u.DBValue(company.item("TaxExemptionReasonCode")))
        d.AddParameter("@APIComments", u.DBValue(company.item("APIComments")))
        d.AddParameter("@HostedInvoice", u.DBValue(company.item("HostedInvoice")))
        d.AddParameter("@AnnualHostedStartDate", u.DBValue(company.item("AnnualHostedStartDate")))
        d.AddParameter("@HostedNumberOfMonths", u.DBValue(company.item("HostedNumberOfMonths")))
        d.AddParameter("@StreamlineHostedAmount", u.DBValue(company.item("StreamlineHostedAmount")))
        d.AddParameter("@AZHostedAmount", u.DBValue(company.item("AZHostedAmount")))
        ' HostedTotalAmount is not taken from the client. It is derived here from the two hosted
        ' amounts, each passed through u.OverrideNull with 0 before they are added: for example,
        ' StreamlineHostedAmount 120 and AZHostedAmount 30 give 150.
        d.AddParameter("@HostedTotalAmount", u.DBValue(u.OverrideNull(company.item("StreamlineHostedAmount"), 0)) + u.DBValue(u.OverrideNull(company.item("AZHostedAmount"), 0)))
        d.AddParameter("@NextHostedInvoiceDate", u.DBValue(company.item("NextHostedInvoiceDate")))
        d.AddParameter("@HostedComments", u.DBValue(company.item("HostedComments")))
        d.AddParameter("@UserKey", userKey)
        ' Tags the change with the screen, method and procedure names, sent as a VarChar of length
        ' 200.
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.company.edit - updateCompanyDetails - sptCompanyUpdate")
        d.ExecNonQuery("sptCompanyUpdate")
        ' A -1 return is reported as -400. The Select does not leave the method, so the
        ' address-validation stamp below still runs after a failed update.
        Select Case d.ReturnValue
          Case -1
            appendError("-400", "row", "", "NJAdmin")
        End Select

        ' Keeps AddressLastValidated in step with the form. A validated address is stamped with
        ' GETDATE(), an edited but unvalidated address is cleared to NULL, and an untouched
        ' address keeps its earlier stamp.
        If company.item("AddressValidated") = True Then
          d.RemoveParameters()
          d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET AddressLastValidated = GETDATE() WHERE CompanyKey = " & u.OverrideBlank(company.item("CompanyKey"), 0, ""))
        ElseIf company.item("AddressChanged") = True And company.item("AddressValidated") = False Then
          d.RemoveParameters()
          d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET AddressLastValidated = NULL WHERE CompanyKey = " & u.OverrideBlank(company.item("CompanyKey"), 0, ""))
        End If
      Catch ex As Exception
        appendError("-401", "row", "", "NJAdmin")
      End Try
    End If

    Return setResponse
  End Function

  ''' <summary>
  ''' Saves only SupportComments through its own procedure. It needs the edit right but none of
  ''' ValidateCompanyInfo's rules. A -1 return becomes -412, and an exception becomes the same -401
  ''' that the full update uses.
  ''' </summary>
  Public Function updateCompanySupportComments(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied

    Dim company As ASObject = parms.item("company")

    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(company.item("CompanyKey"), 0))
      d.AddParameter("@SupportComments", u.DBValue(company.item("SupportComments")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.company.performance - updateCompanySupportComments - sptCompanyUpdateSupportComments")
      d.ExecNonQuery("sptCompanyUpdateSupportComments")
      Select Case d.ReturnValue
        Case -1
          appendError("-412", "row", "", "NJAdmin")
      End Select

    Catch ex As Exception
      appendError("-401", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function


#End Region

#Region "Update"

  ''' <summary>
  ''' Locks a company on its hosting site and then marks it locked locally. It posts a Request of
  ''' Type LockCompany, keyed by HostedKey and wrapped by u.SiteAdminBody, to
  ''' /services/site_admin.aspx. Locked is set to 1 only if the post returns without throwing; the
  ''' reply text is not examined. GetData and GetServerInfo run before the Try, so a failure in
  ''' either is not turned into an appendError.
  ''' </summary>
  Public Function lockCompany(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied
    Dim company As ASObject
    Dim server As ASObject
    Dim ServerAddress As String = ""
    Dim xmlDoc As New System.Xml.XmlDocument
    Dim xmlNode As XmlNode
    Dim xmlAttributeType As XmlAttribute
    Dim xmlAttributeCompanyKey As XmlAttribute

    company = GetData(parms.item("companyKey"))
    server = CType(GetServerInfo(company.item("ServerKey")), ASObject)
    ServerAddress = server.item("ServerAddress")

    xmlNode = xmlDoc.CreateElement("Request")
    xmlAttributeType = xmlDoc.CreateAttribute("Type")
    xmlAttributeCompanyKey = xmlDoc.CreateAttribute("CompanyKey")

    xmlAttributeType.Value = "LockCompany"
    ' The site is addressed by HostedKey, the key pullData stores from the server's own
    ' CompanyKey; the local update below uses the local companyKey instead.
    xmlAttributeCompanyKey.Value = company.item("HostedKey")

    xmlNode.Attributes.Append(xmlAttributeType)
    xmlNode.Attributes.Append(xmlAttributeCompanyKey)
    xmlDoc.AppendChild(xmlNode)

    Dim strResponse As String

    Try
      'Send Lock request to the site
      strResponse = u.MS_HTTPPost(ServerAddress, u.SiteAdminBody(xmlDoc.InnerXml.ToString), "/services/site_admin.aspx", u.OverrideNull(server.item("Port")), u.DBBool(server.item("UseSSL")))

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(parms.item("companyKey"), 0))
      d.AddParameter("@Locked", u.DBValue(1))
      d.AddParameter("@UserKey", u.DBValue(userKey, 0))
      d.AddParameter("@UpdatedByComponent", "jaldelio.company.edit - lockCompany - sptCompanyUpdateLocked")
      d.ExecNonQuery("sptCompanyUpdateLocked")

    Catch ex As Exception
      ' A failed post or update is reported with the server address and the exception message, so
      ' the user can see which host failed.
      appendError("Server:" & ServerAddress & "<br>Error: " & ex.Message, "NJAdmin", "", "")
    End Try

    Return response

  End Function

  ''' <summary>
  ''' Lock path used by updateBillingForPeriod for terminated customers; it has no request or rights
  ''' check of its own. It returns False without contacting any site when the company has no
  ''' ServerKey above 0, and False when the post or the update throws. It returns True only after
  ''' both the remote lock and the local Locked = 1 update have run.
  ''' </summary>
  Private Function lockCompanyFromBilling(companyKey As Long) As Boolean
    Dim company As ASObject
    Dim server As ASObject
    Dim ServerAddress As String = ""
    Dim xmlDoc As New System.Xml.XmlDocument
    Dim xmlNode As XmlNode
    Dim xmlAttributeType As XmlAttribute
    Dim xmlAttributeCompanyKey As XmlAttribute

    company = GetData(companyKey)
    ' Stops before GetServerInfo for a missing ServerKey or one at or below 0; the caller then
    ' labels the row UNABLE TO LOCK.
    If u.OverrideNull(company.item("ServerKey"), 0) <= 0 Then Return False
    server = CType(GetServerInfo(company.item("ServerKey")), ASObject)
    ServerAddress = server.item("ServerAddress")

    xmlNode = xmlDoc.CreateElement("Request")
    xmlAttributeType = xmlDoc.CreateAttribute("Type")
    xmlAttributeCompanyKey = xmlDoc.CreateAttribute("CompanyKey")

    xmlAttributeType.Value = "LockCompany"
    xmlAttributeCompanyKey.Value = company.item("HostedKey")

    xmlNode.Attributes.Append(xmlAttributeType)
    xmlNode.Attributes.Append(xmlAttributeCompanyKey)
    xmlDoc.AppendChild(xmlNode)

    Dim strResponse As String

    Try
      'Send Lock request to the site
      strResponse = u.MS_HTTPPost(ServerAddress, u.SiteAdminBody(xmlDoc.InnerXml.ToString), "/services/site_admin.aspx", u.OverrideNull(server.item("Port")), u.DBBool(server.item("UseSSL")))

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(companyKey, 0))
      d.AddParameter("@Locked", 1)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", "jaldelio.company.dash - lockCompanyFromBilling - sptCompanyUpdateLocked")
      d.ExecNonQuery("sptCompanyUpdateLocked")

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Mirror of lockCompany that sends Type UnlockCompany and writes Locked = 0. The order is the
  ''' same, so the local flag is cleared only after the post returns without an exception.
  ''' </summary>
  Public Function unlockCompany(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied
    Dim company As ASObject
    Dim server As ASObject
    Dim ServerAddress As String = ""
    Dim xmlDoc As New System.Xml.XmlDocument
    Dim xmlNode As XmlNode
    Dim xmlAttributeType As XmlAttribute
    Dim xmlAttributeCompanyKey As XmlAttribute

    company = GetData(parms.item("companyKey"))
    server = CType(GetServerInfo(company.item("ServerKey")), ASObject)
    ServerAddress = server.item("ServerAddress")

    xmlNode = xmlDoc.CreateElement("Request")
    xmlAttributeType = xmlDoc.CreateAttribute("Type")
    xmlAttributeCompanyKey = xmlDoc.CreateAttribute("CompanyKey")

    xmlAttributeType.Value = "UnlockCompany"
    xmlAttributeCompanyKey.Value = company.item("HostedKey")

    xmlNode.Attributes.Append(xmlAttributeType)
    xmlNode.Attributes.Append(xmlAttributeCompanyKey)
    xmlDoc.AppendChild(xmlNode)

    Dim strResponse As String

    Try
      'Send Unlock request to the site
      strResponse = u.MS_HTTPPost(ServerAddress, u.SiteAdminBody(xmlDoc.InnerXml.ToString), "/services/site_admin.aspx", u.OverrideNull(server.item("Port")), u.DBBool(server.item("UseSSL")))

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(parms.item("companyKey"), 0))
      d.AddParameter("@Locked", u.DBValue(0))
      d.AddParameter("@UserKey", u.DBValue(userKey, 0))
      d.AddParameter("@UpdatedByComponent", "jaldelio.company.edit - unlockCompany - sptCompanyUpdateLocked")
      d.ExecNonQuery("sptCompanyUpdateLocked")

    Catch ex As Exception
      appendError("Server:" & ServerAddress & "<br>Error: " & ex.Message, "NJAdmin", "", "")
    End Try

    Return response
  End Function


#Region "Save New"

  Public Function saveNewCompany(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied

    ' parms itself is validated, so TestAccount, Client_ContractID, StopWorkingDate and the
    ' invoice and tax flags must sit at the top level of the request.
    If ValidateCompanyInfo(parms) = True Then
      Try
        d.RemoveParameters()
        d.AddParameter("@HostedKey", u.DBValue(parms.item("HostedKey"), 0))
        d.AddParameter("@SiteName", u.DBValue(parms.item("SiteName")))
        d.AddParameter("@Client_ContractID", u.DBValue(parms.item("Client_ContractID")))
        d.AddParameter("@CompanyName", u.DBValue(parms.item("CompanyName")))
        d.AddParameter("@ContactName", u.DBValue(parms.item("ContactName")))
        d.AddParameter("@ContactEmail", u.DBValue(parms.item("ContactEmail")))
        d.AddParameter("@Address1", u.DBValue(parms.item("Address1")))
        d.AddParameter("@Address2", u.DBValue(parms.item("Address2")))
        d.AddParameter("@Address3", u.DBValue(parms.item("Address3")))
        d.AddParameter("@City", u.DBValue(parms.item("City")))
        d.AddParameter("@State", u.DBValue(parms.item("State")))
        d.AddParameter("@PostalCode", u.DBValue(parms.item("PostalCode")))
        d.AddParameter("@Country", u.DBValue(parms.item("Country")))
        ' Active is passed through u.OverrideBlank with 0 as its fallback before DBValue, unlike
        ' the update path, which sends it as given.
        d.AddParameter("@Active", u.DBValue(u.OverrideBlank(parms.item("Active"), 0)))
        d.AddParameter("@CCName", DBNull.Value)
        d.AddParameter("@CCExpDate", DBNull.Value)
        d.AddParameter("@CCType", DBNull.Value)
        d.AddParameter("@CCNumber", DBNull.Value)
        d.AddParameter("@CCCCV", DBNull.Value)
        d.AddParameter("@CCStreet", DBNull.Value)
        d.AddParameter("@CCZip", DBNull.Value)
        d.AddParameter("@Comments", u.DBValue(parms.item("Comments")))
        d.AddParameter("@MinUsers", u.DBValue(parms.item("MinUsers")))
        d.AddParameter("@CostPerUser", u.DBValue(parms.item("CostPerUser")))
        d.AddParameter("@SupportPerUser", u.DBValue(parms.item("SupportPerUser")))
        d.AddParameter("@AffiliateKey", u.DBValue(parms.item("AffiliateKey")))
        d.AddParameter("@PrimarySupportKey", u.DBValue(parms.item("PrimarySupportKey"), 0))
        d.AddParameter("@PrimarySchedulerKey", u.DBValue(parms.item("PrimarySchedulerKey"), 0))
        d.AddParameter("@StartBillingOn", u.DBValue(parms.item("StartBillingOn")))
        d.AddParameter("@EndBillingOn", u.DBValue(parms.item("EndBillingOn")))
        d.AddParameter("@LoginID", u.DBValue(parms.item("LoginID")))
        d.AddParameter("@Password", u.DBValue(parms.item("Password")))
        d.AddParameter("@InstalledReleaseKey", u.DBValue(parms.item("InstalledReleaseKey"), 0))
        d.AddParameter("@IPAddress", u.DBValue(parms.item("IPAddress")))
        d.AddParameter("@RegisteredUsers", u.DBValue(parms.item("RegisteredUsers")))
        d.AddParameter("@PaymentType", u.DBValue(parms.item("PaymentType")))
        d.AddParameter("@ReasonToLeaveKey", u.DBValue(parms.item("ReasonToLeaveKey"), 0))
        d.AddParameter("@LeaveComments", u.DBValue(parms.item("LeaveComments")))
        d.AddParameter("@ServerKey", u.DBValue(parms.item("ServerKey"), 0))
        d.AddParameter("@NumberOfCompanies", u.DBValue(parms.item("NumberOfCompanies")))
        d.AddParameter("@CheckAdminSite", u.DBValue(parms.item("CheckAdminSite")))
        d.AddParameter("@StopWorkingDate", u.DBValue(parms.item("StopWorkingDate")))
        d.AddParameter("@Domain", u.DBValue(parms.item("Domain")))
        d.AddParameter("@OnHold", u.DBValue(parms.item("OnHold")))
        d.AddParameter("@OnHoldComments", u.DBValue(parms.item("OnHoldComments")))
        d.AddParameter("@MainPhone", u.DBValue(parms.item("MainPhone")))
        d.AddParameter("@EndServiceOn", u.DBValue(parms.item("EndServiceOn")))
        d.AddParameter("@AnnualInvoice", u.DBValue(parms.item("AnnualInvoice")))
        d.AddParameter("@AnnualPaymentRequired", u.DBValue(parms.item("AnnualPaymentRequired")))
        d.AddParameter("@AnnualInvoiceStartDate", u.DBValue(parms.item("AnnualInvoiceStartDate")))
        d.AddParameter("@SupportLevel", u.DBValue(parms.item("SupportLevelKey")))
        d.AddParameter("@SupportInvoiceStartDate", u.DBValue(parms.item("SupportInvoiceStartDate")))
        d.AddParameter("@SupportInvoiceFreq", u.DBValue(parms.item("SupportInvoiceFreq")))
        d.AddParameter("@NumberOfMonths", u.DBValue(parms.item("NumberOfMonths")))
        d.AddParameter("@LastAnnualInvoiceDate", u.DBValue(parms.item("LastAnnualInvoiceDate")))
        d.AddParameter("@LastSupportInvoiceDate", u.DBValue(parms.item("LastSupportInvoiceDate")))
        d.AddParameter("@OriginalNumOfRegUsers", u.DBValue(parms.item("OriginalNumOfRegUsers")))
        d.AddParameter("@NumOfFreeRegUsers", u.DBValue(parms.item("NumOfFreeRegUsers")))
        d.AddParameter("@OriginalAnnualSMAAmount", u.DBValue(parms.item("OriginalAnnualSMAAmount")))
        d.AddParameter("@LastSMAGenerated", u.DBValue(parms.item("LastSMAGenerated")))
        d.AddParameter("@CustomInvoice", u.DBValue(parms.item("CustomInvoice")))
        d.AddParameter("@CustomInvoiceStartDate", u.DBValue(parms.item("CustomInvoiceStartDate")))
        d.AddParameter("@NextCustomInvoiceDate", u.DBValue(parms.item("NextCustomInvoiceDate")))
        d.AddParameter("@CustomNumOfMonths", u.DBValue(parms.item("CustomNumOfMonths")))
        d.AddParameter("@TestAccount", u.DBValue(parms.item("TestAccount")))
        d.AddParameter("@MarComm", u.DBValue(parms.item("MarComm")))
        d.AddParameter("@AdditionalStorageEndDate", u.DBValue(parms.item("AdditionalStorageEndDate")))
        d.AddParameter("@SendPaidInvoice", u.DBValue(parms.item("SendPaidInvoice")))
        d.AddParameter("@NumberOfBlocks", u.DBValue(parms.item("NumberOfBlocks")))
        d.AddParameter("@BlockStorageStartDate", u.DBValue(parms.item("BlockStorageStartDate")))
        d.AddParameter("@BlockStorageEndDate", u.DBValue(parms.item("BlockStorageEndDate")))
        d.AddParameter("@StorageIncluded", u.DBValue(parms.item("StorageIncluded")))
        d.AddParameter("@ContractUpdated", u.DBValue(parms.item("ContractUpdated")))
        d.AddParameter("@LevelBilling", u.DBValue(parms.item("LevelBilling")))
        d.AddParameter("@AnnualPaymentType", u.DBValue(parms.item("AnnualPaymentType")))
        d.AddParameter("@DataPlanOnly", u.DBValue(parms.item("DataPlanOnly")))
        d.AddParameter("@LocalHostedAsInstalled", u.DBValue(parms.item("LocalHostedAsInstalled")))
        d.AddParameter("@UserKey", userKey)
        ' Unlike the update paths, the audit label comes from the client in
        ' parms("UpdatedByComponent").
        d.AddParameter("@UpdatedByComponent", u.DBValue(parms.item("UpdatedByComponent")))
        d.AddParameter("@SupportComments", u.DBValue(parms.item("SupportComments")))
        d.AddParameter("@RemoteAccessComments", u.DBValue(parms.item("RemoteAccessComments")))
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("sptCompanyInsert")
        Select Case d.ReturnValue
          Case -1
            appendError("-402", "row", "", "NJAdmin")
          Case Else
            ' Any return other than -1, including 0, counts as success. The key is read from the
            ' output parameter after the call, with 0 as the OverrideNull fallback.
            Dim strNewCompanyKey As Integer = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
            data.Item("companyKey") = strNewCompanyKey
        End Select
      Catch ex As Exception
        appendError("-403", "row", "", "NJAdmin")
      End Try
    End If

    Return setResponse
  End Function

  ''' <summary>
  ''' Deletes through sptCompanyDelete and reports negative return codes only when d.ErrorCount is
  ''' 0. -13 is accepted silently. Values below -15 are passed on as their own code with the company
  ''' section. Any other negative value, such as -14 or -2, gets a generic message prefixed with the
  ''' number. Example: a return of -20 produces appendError("-20", "row", "", "company").
  ''' </summary>
  Public Function deleteCompany(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupdelete") Then Return setResponseAccessDenied()
    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", parms.item("CompanyKey"))
      d.ExecNonQuery("sptCompanyDelete")
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -13
              'No rows deleted. In TRAN
            Case Is < -15
              'There is a row lock on something in the list so nothing was deleted.
              appendError(CStr(d.ReturnValue), "row", "", "company")
            Case Else
              appendError(d.ReturnValue & ": " & "An unexpected error occurred when deleting the Company")
          End Select
        End If
      End If
    Catch ex As Exception
      appendError("-404", "row")
    End Try

    Return setResponse

  End Function
#End Region

#Region "Get Info and update"

  ''' <summary>
  ''' Returns the server list under servers, through the private overload of the same name, for
  ''' callers holding bill_getlatestcompanies.
  ''' </summary>
  Public Function getServerList(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_getlatestcompanies") Then Return setResponseAccessDenied()
    addTable(getServerList(), "servers")
    Return setResponse
  End Function

  ''' <summary>
  ''' Stores the sptServerGetList result in dt, which is declared outside this class, and returns
  ''' that same table, so dt still holds it after the call.
  ''' </summary>
  Private Function getServerList() As DataTable
    d.RemoveParameters()
    dt = d.ExecuteDataTable("sptServerGetList")
    Return dt

  End Function

#Region "Update Users"

  ''' <summary>
  ''' Brings local company rows in line with each listed hosting server, in two optional passes
  ''' chosen by options. GetLatestCompanies fetches the server's companies and inserts any whose
  ''' remote CompanyKey is positive and not yet stored as a HostedKey for that ServerKey; this pass
  ''' leaves existing rows as they are. UpdateStats copies each remote user count into
  ''' CurrentUserCount for servers that are active and included in billing. A HostedKey stored
  ''' twice, or any other exception, ends the call with an error.
  ''' </summary>
  Public Function pullData(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_getlatestcompanies") Then Return setResponseAccessDenied()
    Dim servers As Array
    Dim ServerKey As Long
    Dim serverResponse As ASObject
    Dim htHostedCompanies As Hashtable
    Dim dv As DataView
    Dim b As Boolean
    Dim bUpdateStats As Boolean

    Try
      servers = parms.item("servers")
      ' Both flags have False as the OverrideBlank fallback. Both may be on; the company import
      ' then runs before the user count update for the same server.
      b = u.OverrideBlank(parms.item("options").item("GetLatestCompanies"), False, "")
      bUpdateStats = u.OverrideBlank(parms.item("options").item("UpdateStats"), False, "")
      Dim tools As New ToolsX
      For Each serv As ASObject In servers
        ServerKey = serv.item("ServerKey")
        If b = True Then
          ' callServer returns an object whose data.companies array holds one ASObject per hosted
          ' company; each entry's CompanyKey becomes HostedKey on insert.
          serverResponse = tools.callServer(serv, "GetCompanies")
          If serverResponse.item("data").item("companies") IsNot Nothing Then
            Dim rCompanies As Array = serverResponse.item("data").item("companies")
            d.RemoveParameters()
            d.AddParameter("@ServerKey", ServerKey)
            dv = d.ExecuteDataView("sptCompanyGetServerList")
            ' The set of stored HostedKeys is rebuilt for each server, so the same remote key on
            ' two different servers is handled independently.
            htHostedCompanies = New Hashtable
            For Each drv As DataRowView In dv
              Try
                ' Hashtable.Add throws on a repeated key, and that is how two local rows sharing
                ' one HostedKey on the same server are found. The duplicate is matched by the
                ' exception text and reported with the company name and key. Any other failure
                ' while building the set also ends the whole request at once.
                htHostedCompanies.Add(u.OverrideBlank(drv.Item("HostedKey"), 0), u.OverrideBlank(drv.Item("HostedKey"), 0))
              Catch ex2 As Exception
                If ex2.Message.Contains("Item has already been added") Then
                  appendError("Duplicate company exists for " & drv.Item("CompanyName") & " with hosted key " & drv.Item("HostedKey"), "row", "", "")
                  Return response
                Else
                  appendError("There was an unexpected error getting the latest company information from the server(1)-" & ex2.Message, "row", "", "")
                  Return response
                End If
              End Try
            Next
            For Each oComp As ASObject In rCompanies
              ' A remote company is imported only when its CompanyKey is above 0 and absent from
              ' the set. Example: stored HostedKeys {3, 7} and remote keys 3, 5 and 0 insert only
              ' 5; 0 fails the > 0 test.
              If htHostedCompanies.ContainsKey(u.OverrideBlank(oComp.Item("CompanyKey"), 0)) = False And u.OverrideBlank(oComp.Item("CompanyKey"), 0) > 0 Then
                d.RemoveParameters()
                d.AddParameter("@HostedKey", u.OverrideBlank(oComp.Item("CompanyKey"), 0))
                d.AddParameter("@SiteName", "")
                d.AddParameter("@CompanyName", u.DBValue(oComp.Item("CompanyName")))
                d.AddParameter("@ContactName", "")
                d.AddParameter("@ContactEmail", "")
                d.AddParameter("@Address1", u.DBValue(oComp.Item("Address1")))
                d.AddParameter("@Address2", u.DBValue(oComp.Item("Address2")))
                d.AddParameter("@Address3", u.DBValue(oComp.Item("Address3")))
                d.AddParameter("@City", u.DBValue(oComp.Item("City")))
                d.AddParameter("@State", u.DBValue(oComp.Item("State")))
                d.AddParameter("@PostalCode", u.DBValue(oComp.Item("PostalCode")))
                d.AddParameter("@Country", u.DBValue(oComp.Item("Country")))
                ' New imports get fixed defaults: active, CostPerUser 35, SupportPerUser 10 and
                ' billing start from the remote DateJoined. The card street and zip are copied
                ' from the address. Affiliate, support and scheduler keys come from the
                ' DefaultAffiliateKey, DefaultSupportKey and DefaultSchedulerKey app settings,
                ' with fallbacks of 1, 0 and 0.
                d.AddParameter("@Active", 1)
                d.AddParameter("@CCName", "")
                d.AddParameter("@CCExpDate", "")
                d.AddParameter("@CCType", "")
                d.AddParameter("@CCNumber", "")
                d.AddParameter("@CCCCV", "")
                d.AddParameter("@CCStreet", u.DBValue(oComp.Item("Address1")))
                d.AddParameter("@CCZip", u.DBValue(oComp.Item("PostalCode")))
                d.AddParameter("@Comments", "")
                d.AddParameter("@MinUsers", 0)
                d.AddParameter("@CostPerUser", 35)
                d.AddParameter("@SupportPerUser", 10)
                d.AddParameter("@AffiliateKey", u.OverrideBlank(u.GetAppSetting("DefaultAffiliateKey"), 1))
                d.AddParameter("@PrimarySupportKey", u.OverrideBlank(u.GetAppSetting("DefaultSupportKey"), 0))
                d.AddParameter("@PrimarySchedulerKey", u.OverrideBlank(u.GetAppSetting("DefaultSchedulerKey"), 0))
                d.AddParameter("@StartBillingOn", u.DBValue(oComp.Item("DateJoined")))
                d.AddParameter("@EndBillingOn", DBNull.Value)
                d.AddParameter("@LoginID", "")
                d.AddParameter("@Password", "")
                d.AddParameter("@InstalledReleaseKey", 0)
                d.AddParameter("@IPAddress", "")
                d.AddParameter("@RegisteredUsers", 0)
                d.AddParameter("@PaymentType", "")
                d.AddParameter("@ReasonToLeaveKey", 0)
                d.AddParameter("@LeaveComments", "")
                ' Ties the row to the server being processed; this is what makes the HostedKey
                ' lookup per server on later runs.
                d.AddParameter("@ServerKey", ServerKey)
                d.AddParameter("@Domain", "")
                d.AddParameter("@OnHold", 0)
                d.AddParameter("@OnHoldComments", "")
                d.AddParameter("@MainPhone", "")
                d.AddParameter("@EndServiceOn", DBNull.Value)
                d.AddParameter("@AnnualInvoice", DBNull.Value)
                d.AddParameter("@AnnualInvoiceStartDate", DBNull.Value)
                d.AddParameter("@SupportLevel", DBNull.Value)
                d.AddParameter("@SupportInvoiceStartDate", DBNull.Value)
                d.AddParameter("@SupportInvoiceFreq", DBNull.Value)
                d.AddParameter("@NumberOfMonths", DBNull.Value)
                d.AddParameter("@LastAnnualInvoiceDate", DBNull.Value)
                d.AddParameter("@LastSupportInvoiceDate", DBNull.Value)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@UpdatedByComponent", "jaldelio - GetCompanies - sptCompanyInsert")
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptCompanyInsert")
              End If
            Next
          End If
        End If
        ' Stats are refreshed only for servers flagged Active = 1, and the remote count is fetched
        ' only when IncludeInBilling is 1 as well.
        If bUpdateStats And serv.item("Active") = 1 Then
          d.RemoveParameters()
          d.AddParameter("@ServerKey", ServerKey)
          dv = d.ExecuteDataView("sptCompanyGetServerList")
          If serv.item("IncludeInBilling") = 1 Then
            serverResponse = tools.callServer(serv, "GetUserCount")
            If serverResponse.item("data").item("users") IsNot Nothing Then
              Dim rUsers As Array = serverResponse.item("data").item("users")
              For Each usr As ASObject In rUsers
                ' Each remote entry updates only the local row matching both its HostedKey and
                ' this ServerKey; a remote company with no local row changes nothing.
                d.RemoveParameters()
                'Update user count because it is not available on server
                d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CurrentUserCount = " & u.OverrideBlank(usr.Item("UserCount"), 0, "") & " WHERE HostedKey = " & u.OverrideBlank(usr.Item("CompanyKey"), 0, "") & " and ServerKey = " & ServerKey)
              Next
            End If
          End If
        End If
      Next
      ' Success is returned only after every server in the list has been processed; the first
      ' exception skips the remaining servers.
      Return setResponse
    Catch ex As Exception
      appendError("There was an unexpected error getting the latest company information from the server(2)-" & ex.Message, "row", "", "")
      Return response
    End Try
  End Function

  ''' <summary>
  ''' Runs only the user-count refresh from pullData, for every listed server, without checking
  ''' Active or IncludeInBilling. Each remote entry sets CurrentUserCount on the row with the same
  ''' HostedKey and ServerKey. The first exception ends the loop and is reported as error (2).
  ''' </summary>
  Public Function pullUsers(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_getlatestcompanies") Then Return setResponseAccessDenied()
    Dim servers As Array
    Dim ServerKey As Long
    Dim serverResponse As ASObject

    Try
      servers = parms.item("servers")
      Dim tools As New ToolsX
      For Each serv As ASObject In servers
        ServerKey = serv.item("ServerKey")
        serverResponse = tools.callServer(serv, "GetUserCount")
        If serverResponse.item("data").item("users") IsNot Nothing Then
          Dim rUsers As Array = serverResponse.item("data").item("users")
          For Each usr As ASObject In rUsers
            d.RemoveParameters()
            'Update user count because it is not available on server through gipResponse
            d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CurrentUserCount = " & u.OverrideBlank(usr.Item("UserCount"), 0, "") & " WHERE HostedKey = " & u.OverrideBlank(usr.Item("CompanyKey"), 0, "") & " and ServerKey = " & ServerKey)
          Next
        End If
      Next
      Return setResponse
    Catch ex As Exception
      appendError("There was an unexpected error getting the latest user information from the server(2)-" & ex.Message, "row", "", "")
      Return response
    End Try
  End Function


  ''' <summary>
  ''' Lists the company's contacts through sptCompanyContactGetActiveList. getAllUserList uses
  ''' sptCompanyContactGetList under the same users key, so the client reads either result the same
  ''' way.
  ''' </summary>
  Public Function getUserList(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("users") = d.ExecuteDataTable("sptCompanyContactGetActiveList")
    Return setResponse
  End Function

  Public Function getAllUserList(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("users") = d.ExecuteDataTable("sptCompanyContactGetList")
    Return setResponse
  End Function

#End Region

  ''' <summary>
  ''' Lists companies for the serverKey parameter, the same ServerKey that pullData stores on
  ''' imported rows.
  ''' </summary>
  Public Function getCompaniesForServer(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@ServerKey", parms.item("serverKey"))
    data.item("companies") = d.ExecuteDataTable("sptCompanyByServerList")
    Return setResponse
  End Function

#End Region

#Region "Billing"

  ''' <summary>
  ''' Saves card and bank payment details after a chain of format checks that stops at the first
  ''' failure. A non-empty card number goes through u.Encrypt before it is stored, to match the
  ''' u.Decrypt in loadCompany. A -1 return becomes -435 and an exception becomes -436.
  ''' </summary>
  Public Function updateCompanyCCDetails(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_invoiceresearch") Then Return setResponseAccessDenied()
    Dim company As ASObject = parms.item("company")

    ' Each check applies only when its field is non-empty, so blank fields pass and are saved
    ' blank. VB's And does not short-circuit, so IsNumeric is still evaluated for blank values.
    If u.OverrideBlank(company.Item("CCNumber"), "").Length > 0 And Not IsNumeric(company.Item("CCNumber")) Then
      appendError("-430", "row", "", "NJAdmin")
      Return response
    End If

    If u.OverrideBlank(company.Item("CCExpDate"), "").Length > 0 And Not IsNumeric(company.Item("CCExpDate")) Then
      appendError("-431", "row", "", "NJAdmin")
      Return response
    End If

    If u.OverrideBlank(company.Item("CCCCV"), "").Length > 0 And Not IsNumeric(company.Item("CCCCV")) Then
      appendError("-432", "row", "", "NJAdmin")
      Return response
    End If

    If u.OverrideBlank(company.Item("ACHBank"), "").Length > 0 And Not IsNumeric(company.Item("ACHBank")) Then
      appendError("-433", "row", "", "NJAdmin")
      Return response
    End If

    ' ACHBank rules, checked in this order: numeric (-433), first digit 0 to 3 (-437), at most 9
    ' characters (-438). Example: 412345678 fails with -437; 0123456789 passes the first-digit
    ' test and then fails with -438 for its 10 characters.
    If u.OverrideBlank(company.Item("ACHBank"), "").Length > 0 And Not (Mid(company.Item("ACHBank"), 1, 1) = "0" Or Mid(company.Item("ACHBank"), 1, 1) = "1" Or Mid(company.Item("ACHBank"), 1, 1) = "2" Or Mid(company.Item("ACHBank"), 1, 1) = "3") Then
      appendError("-437", "row", "", "NJAdmin")
      Return response
    End If

    If u.OverrideBlank(company.Item("ACHBank"), "").Length > 0 And u.OverrideBlank(company.Item("ACHBank"), "").Length > 9 Then
      appendError("-438", "row", "", "NJAdmin")
      Return response
    End If

    If u.OverrideBlank(company.Item("ACHAccount"), "").Length > 0 And Not IsNumeric(company.Item("ACHAccount")) Then
      appendError("-434", "row", "", "NJAdmin")
      Return response
    End If

    ' Only a non-empty number is encrypted; an empty one is sent as an empty value.
    Dim sCCNumber As String = u.OverrideBlank(company.Item("CCNumber"))
    If sCCNumber.Length > 0 Then sCCNumber = u.Encrypt(sCCNumber)

    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(company.Item("CompanyKey")))
      d.AddParameter("@CCName", u.DBValue(company.Item("CCName")))
      d.AddParameter("@CCExpDate", u.DBValue(company.Item("CCExpDate")))
      d.AddParameter("@CCNumber", u.DBValue(sCCNumber))
      d.AddParameter("@CCCCV", u.DBValue(company.Item("CCCCV")))
      d.AddParameter("@CCStreet", u.DBValue(company.Item("CCStreet")))
      d.AddParameter("@CCZip", u.DBValue(company.Item("CCZip")))
      d.AddParameter("@PaymentType", u.DBValue(company.Item("PaymentType")))
      d.AddParameter("@ACHBank", u.DBValue(company.Item("ACHBank")))
      d.AddParameter("@ACHAccount", u.DBValue(company.Item("ACHAccount")))
      d.AddParameter("@Comment", u.DBValue(company.Item("Comment")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.company.edit - Update - sptCompanyUpdateCC")
      d.ExecNonQuery("sptCompanyUpdateCC")

      Select Case d.ReturnValue
        Case -1
          appendError("-435", "row", "", "NJAdmin")
      End Select
    Catch ex As Exception
      appendError("-436", "row", "", "NJAdmin")
    End Try

    Return setResponse
  End Function

  ''' <summary>
  ''' Returns the company's invoices under billinghistory from sptInvoiceGetCompanyList; no rights
  ''' check is made.
  ''' </summary>
  Public Function loadBillingHistory(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("billinghistory") = d.ExecuteDataTable("sptInvoiceGetCompanyList")
    Return setResponse
  End Function

  ''' <summary>
  ''' Lists one company's prepayments. loadPrepay below fetches a single prepayment by prepayKey,
  ''' still returned as a table.
  ''' </summary>
  Public Function loadPrepays(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("companyprepays") = d.ExecuteDataTable("sptPrepayGetList")

    Return setResponse
  End Function

  Public Function loadPrepay(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@PrepayKey", parms.item("prepayKey"))
    data.item("companyprepay") = d.ExecuteDataTable("sptPrepayGet")
    Return setResponse

  End Function

  ''' <summary>
  ''' Updates a prepayment using the CompanyKey inside the prepay object itself. A -1 return becomes
  ''' -440 and an exception becomes -441.
  ''' </summary>
  Public Function updatePrepay(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied()

    Dim prepay As ASObject = parms.item("prepay")
    Try
      d.RemoveParameters()
      d.AddParameter("@PrepayKey", u.DBValue(prepay.item("PrepayKey")))
      d.AddParameter("@CompanyKey", u.DBValue(prepay.item("CompanyKey")))
      d.AddParameter("@Qty", u.DBValue(prepay.item("Qty")))
      d.AddParameter("@RightLevel", u.DBValue(prepay.item("RightLevel")))
      d.AddParameter("@StartDate", u.DBValue(prepay.item("StartDate")))
      d.AddParameter("@EndDate", u.DBValue(prepay.item("EndDate")))
      d.AddParameter("@UnitAmount", u.DBValue(prepay.item("UnitAmount")))
      d.AddParameter("@Description", u.DBValue(prepay.item("Description")))
      d.ExecNonQuery("sptPrepayUpdate")
      Select Case d.ReturnValue
        Case -1
          appendError("-440", "row", "", "NJAdmin")
      End Select

    Catch ex As Exception
      appendError("-441", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

  ''' <summary>
  ''' Runs the billing-period update from startDate and returns its result rows as billingUpdates.
  ''' Rows whose Message is "Customer terminated" are then locked through lockCompanyFromBilling,
  ''' and the message is rewritten before the table is sent. Example: a terminated row whose company
  ''' has ServerKey 0 comes back as "UNABLE TO LOCK Customer terminated".
  ''' </summary>
  Public Function updateBillingForPeriod(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied()
    d.RemoveParameters
    d.AddParameter("@StartDateToSearch", u.DBValue(parms.item("startDate")))
    d.AddParameter("@UserKey", userKey)

    data("billingUpdates") = d.ExecuteDataTable("sptCompanyUpdateBillingForPeriod")

    ' The loop edits the rows of the table already stored in data, so nothing has to be written
    ' back. Rows with any other message text are returned untouched.
    For Each row As DataRow In data("billingUpdates").Rows
      If row("Message") = "Customer terminated" Then
        Dim bLocked As Boolean = False
        bLocked = lockCompanyFromBilling(row("CompanyKey"))
        If bLocked Then
          row("Message") = "LOCKED " & row("Message")
        Else
          row("Message") = "UNABLE TO LOCK " & row("Message")
        End If
      End If
    Next

    Return setResponse

  End Function

  ''' <summary>
  ''' Runs sptCompanyUpdateBillingInfo for one contractKey and maps its codes for the client: -102
  ''' to -512, -101 to -511 and -1 to -510. Any other value counts as success.
  ''' </summary>
  Public Function makeActiveBilling(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied()
    d.RemoveParameters
    d.AddParameter("@ContractKey", parms.item("contractKey"))
    d.AddParameter("@UserKey", userKey)
    d.ExecNonQuery("sptCompanyUpdateBillingInfo")
    Select Case d.ReturnValue
      Case -102
        appendError("-512", "row", "", "NJAdmin")
      Case -101
        appendError("-511", "row", "", "NJAdmin")
      Case -1
        appendError("-510", "row", "", "NJAdmin")
    End Select

    Return setResponse

  End Function

  ''' <summary>
  ''' Creates a prepayment. Unlike updatePrepay, the company comes from parms("CompanyKey") and not
  ''' from the prepay object. Any return other than -1 sends the new key back as prepayKey.
  ''' </summary>
  Public Function newCompanyPrepay(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupedit") Then Return setResponseAccessDenied()

    Dim prepay As ASObject = parms.item("prepay")
    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(parms.item("CompanyKey")))
      d.AddParameter("@Qty", u.DBValue(prepay.item("Qty")))
      d.AddParameter("@RightLevel", u.DBValue(prepay.item("RightLevel")))
      d.AddParameter("@StartDate", u.DBValue(prepay.item("StartDate")))
      d.AddParameter("@EndDate", u.DBValue(prepay.item("EndDate")))
      d.AddParameter("@UnitAmount", u.DBValue(prepay.item("UnitAmount")))
      d.AddParameter("@Description", u.DBValue(prepay.item("Description")))
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
      d.ExecNonQuery("sptPrepayInsert")
      Select Case d.ReturnValue
        Case -1
          appendError("-442", "row", "", "NJAdmin")
        Case Else
          Dim strNewCompanyPrepayKey As Integer = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
          data.item("prepayKey") = strNewCompanyPrepayKey
      End Select
    Catch ex As Exception
      appendError("-443", "row", "", "NJAdmin")
    End Try
    Return setResponse

  End Function

  ''' <summary>
  ''' Needs the delete right, as the company, purchase and contract deletes do. A -1 return becomes
  ''' -444 and an exception becomes -445.
  ''' </summary>
  Public Function deletePrepay(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupdelete") Then Return setResponseAccessDenied()
    Try
      d.RemoveParameters()
      d.AddParameter("@PrepayKey", parms.item("prepayKey"))
      d.ExecNonQuery("sptPrepayDelete")
      Select Case d.ReturnValue
        Case -1
          appendError("-444", "row", "", "NJAdmin")
      End Select
    Catch ex As Exception
      appendError("-445", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

#Region "Billing/New Purchases"

  ''' <summary>
  ''' Lists the company's purchases. loadPurchase below returns one by newPurchasesKey and requires
  ''' bill_companysetup.
  ''' </summary>
  Public Function loadPurchases(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("purchases") = d.ExecuteDataTable("sptNewPurchasesGetList")
    Return setResponse

  End Function

  Public Function loadPurchase(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetup") Then Return setResponseAccessDenied()
    d.RemoveParameters()
    d.AddParameter("@NewPurchasesKey", parms.item("newPurchasesKey"))
    data.item("newpurchase") = d.ExecuteDataTable("sptNewPurchasesGet")
    Return setResponse
  End Function

  ''' <summary>
  ''' Edits a purchase unless it has already been invoiced. An InvoicedDate that u.DBDateValue
  ''' returns as anything other than DBNull blocks the edit with -460 before anything is written.
  ''' The procedure's -100 is reported as -447 and -1 as -446.
  ''' </summary>
  Public Function updateNewPurchase(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim purchase As ASObject = parms.item("newpurchase")
    If Not hasRight("bill_companysetup") Then Return setResponseAccessDenied()
    If Not IsDBNull(u.DBDateValue(purchase.item("InvoicedDate"), False)) Then
      appendError("-460", "row", "", "NJAdmin") 'purchase already invoiced
      Return setResponse()
    End If

    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(purchase.item("CompanyKey")))
      d.AddParameter("@NewPurchasesKey", u.DBValue(purchase.item("NewPurchasesKey")))
      d.AddParameter("@NewUsersToAdd", u.DBValue(purchase.item("NewUsersToAdd")))
      d.AddParameter("@RightLevel", u.DBValue(purchase.item("RightLevel")))
      d.AddParameter("@CostPerUser", u.DBValue(purchase.item("CostPerUser")))
      d.AddParameter("@ManualUserCountUpdate", u.DBValue(purchase.item("ManualUserCountUpdate")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@Comment", u.DBValue(purchase.item("Comment")))
      d.ExecNonQuery("sptNewPurchasesUpdate")

      Select Case d.ReturnValue
        Case -100
          appendError("-447", "row", "", "NJAdmin") 'insufficient data
        Case -1
          appendError("-446", "row", "", "NJAdmin")
      End Select
    Catch ex As Exception
      appendError("-448", "row", "", "NJAdmin")
    End Try
    Return setResponse
  End Function

  ''' <summary>
  ''' Adds a purchase for parms("CompanyKey"). Returns of -100 and -1 map to -447 and -449; any
  ''' other return sends the new key back as newPurchasesKey.
  ''' </summary>
  Public Function newNewPurchase(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim purchase As ASObject = parms.item("newpurchase")
    If Not hasRight("bill_companysetup") Then Return setResponseAccessDenied()

    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(parms.item("CompanyKey")))
      d.AddParameter("@NewUsersToAdd", u.DBValue(purchase.item("NewUsersToAdd")))
      d.AddParameter("@RightLevel", u.DBValue(purchase.item("RightLevel")))
      d.AddParameter("@CostPerUser", u.DBValue(purchase.item("CostPerUser")))
      d.AddParameter("@ManualUserCountUpdate", u.DBValue(purchase.item("ManualUserCountUpdate")))
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@Comment", u.DBValue(purchase.item("Comment")))
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
      d.ExecNonQuery("sptNewPurchasesInsert")
      Select Case d.ReturnValue
        Case -100
          appendError("-447", "row", "", "NJAdmin") 'insufficient data
        Case -1
          appendError("-449", "row", "", "NJAdmin")
        Case Else
          Dim strNewPurchasesKey As Integer = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
          data.item("newPurchasesKey") = strNewPurchasesKey
      End Select
    Catch ex As Exception
      appendError("-450", "row", "", "NJAdmin")
    End Try
    Return setResponse
  End Function

  ''' <summary>
  ''' Uses the same invoiced guard as updateNewPurchase, but reads InvoicedDate from the newpurchase
  ''' object while deleting by the separate newPurchasesKey parameter, so the client must send both.
  ''' Only -1 is reported, as -461, and only when d.ErrorCount is 0.
  ''' </summary>
  Public Function deleteNewPurchase(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupdelete") Then Return setResponseAccessDenied()
    If Not IsDBNull(u.DBDateValue(parms.item("newpurchase").item("InvoicedDate"), False)) Then
      appendError("-460", "row", "", "NJAdmin") 'purchase already invoiced
      Return setResponse()
    End If
    Try
      d.RemoveParameters()
      d.AddParameter("@NewPurchasesKey", parms.item("newPurchasesKey"))
      d.ExecNonQuery("sptNewPurchasesDelete")
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            appendError("-461", "row", "", "NJAdmin") 'purchase was not deleted due to server issue
          End If
        End If
      End If
    Catch ex As Exception
      appendError("-451", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function


#End Region

#Region "Install History"

  ''' <summary>
  ''' Returns the company's release history rows from sptCompanyGetReleases under installhistory.
  ''' </summary>
  Public Function loadInstallHistory(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("installhistory") = d.ExecuteDataTable("sptCompanyGetReleases")
    Return setResponse

  End Function

#End Region

#Region "Contracts Billing"

  ''' <summary>
  ''' Returns one contract by contractKey, as a table, in the same way loadPrepay and loadPurchase
  ''' do.
  ''' </summary>
  Public Function loadContract(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@ContractKey", parms.item("contractKey"))
    data.item("companycontract") = d.ExecuteDataTable("sptContractGet")
    Return setResponse

  End Function

  Public Function loadContracts(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", parms.item("companyKey"))
    data.item("companycontracts") = d.ExecuteDataTable("sptContractGetList")
    Return setResponse

  End Function

  ''' <summary>
  ''' Adds a contract after two checks. A termination date, when given, must come after the start
  ''' date (-508). No existing contract of the company may end after the new start date (-506), and
  ''' a count query that returns no row is refused with -507. The contract fields come from
  ''' parms("contracts"), while the company key sits at the top level.
  ''' </summary>
  Public Function newCompanyContracts(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim contract As ASObject = parms.item("contracts")
    If Not hasRight("bill_invoicingedit") Then Return setResponse()

    If u.OverrideBlank(contract.item("TerminationDate"), "").Length > 0 And contract.item("TerminationDate") <= contract.item("StartDate") Then
      appendError("-508", "row", "", "NJAdmin")
      Return setResponse()
    End If

    Try
      Dim sSql As String

      ' Now check to see if there's already a contract for that timeframe 
      ' This will only pick up if start dates are overlapping which is a problem.
      ' We probably won't allow for overlapping contracts, but we can see how this works once we get clients management in place.
      sSql = "SELECT COUNT(*) AS ContractExists FROM tContract (NOLOCK) "
      sSql = sSql & "WHERE CompanyKey = " & u.OverrideBlank(parms.item("CompanyKey"), 0, "")
      ' The start date is quoted with its single quotes doubled. Any stored contract whose EndDate
      ' is later than the new start counts as an overlap, whatever its own start, so a new
      ' contract must begin on or after the latest EndDate. Rows with a NULL EndDate fail the
      ' comparison and do not count.
      sSql = sSql & "  AND '" & (u.DBValue(contract.item("StartDate")) & "").Replace("'", "''") & "' < EndDate"
      d.RemoveParameters()
      Dim drExists As DataRow = d.ExecuteDataRow(CommandType.Text, sSql)
      If d.Populated Then
        If drExists("ContractExists") > 0 Then
          appendError("-506", "row", "", "NJAdmin")
          Return setResponse()
        End If
      Else
        appendError("-507", "row", "", "NJAdmin")
        Return setResponse()
      End If

      ' Parameters are cleared again because the text query above ran through the same d.
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", u.DBValue(parms.item("CompanyKey")))
      d.AddParameter("@StartDate", u.DBValue(contract.item("StartDate")))
      d.AddParameter("@Months", u.DBValue(contract.item("Months")))
      d.AddParameter("@EndDate", u.DBValue(contract.item("EndDate")))
      d.AddParameter("@MinUsers", u.DBValue(contract.item("MinUsers")))
      d.AddParameter("@CostPerUser", u.DBValue(contract.item("CostPerUser")))
      d.AddParameter("@SupportPerUser", u.DBValue(contract.item("SupportPerUser")))
      d.AddParameter("@Comments", u.DBValue(contract.item("Comments")))
      d.AddParameter("@TerminationDate", u.DBValue(contract.item("TerminationDate")))
      d.AddParameter("@ContractType", u.DBValue(contract.item("ContractType")))
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
      d.ExecNonQuery("sptContractInsert")
      ' Any return other than -1 is success and sends contractKey back from @oIdentity.
      Select Case d.ReturnValue
        Case -1
          appendError("-472", "row", "", "NJAdmin")
        Case Else
          Dim strNewContractKey As Integer = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
          data.item("contractKey") = strNewContractKey
      End Select
    Catch ex As Exception
      appendError("-473", "row", "", "NJAdmin")
    End Try

    Return setResponse
  End Function

  ''' <summary>
  ''' Updates a contract under the same termination-date rule as newCompanyContracts, but without
  ''' the overlap query. A -1 return becomes -471, and an exception becomes -473, the same code the
  ''' insert uses.
  ''' </summary>
  Public Function updateContract(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim contract As ASObject = parms.item("contract")
    If Not hasRight("bill_invoicingedit") Then Return setResponseAccessDenied()

    If u.OverrideBlank(contract.item("TerminationDate"), "").Length > 0 And contract.item("TerminationDate") <= contract.item("StartDate") Then
      appendError("-508", "row", "", "NJAdmin")
      Return setResponse()
    End If

    Try
      d.RemoveParameters()
      d.AddParameter("@ContractKey", u.DBValue(contract.item("ContractKey")))
      d.AddParameter("@CompanyKey", u.DBValue(contract.item("CompanyKey")))
      d.AddParameter("@StartDate", u.DBValue(contract.item("StartDate")))
      d.AddParameter("@Months", u.DBValue(contract.item("Months")))
      d.AddParameter("@EndDate", u.DBValue(contract.item("EndDate")))
      d.AddParameter("@MinUsers", u.DBValue(contract.item("MinUsers")))
      d.AddParameter("@CostPerUser", u.DBValue(contract.item("CostPerUser")))
      d.AddParameter("@SupportPerUser", u.DBValue(contract.item("SupportPerUser")))
      d.AddParameter("@Comments", u.DBValue(contract.item("Comments")))
      d.AddParameter("@TerminationDate", u.DBValue(contract.item("TerminationDate")))
      d.AddParameter("@ContractType", u.DBValue(contract.item("ContractType")))
      d.ExecNonQuery("sptContractUpdate")
      Select Case d.ReturnValue
        Case -1
          appendError("-471", "row", "", "NJAdmin")
      End Select
    Catch ex As Exception
      appendError("-473", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

  ''' <summary>
  ''' Deletes a contract by contractKey. A -1 return becomes -474 and an exception becomes -475.
  ''' </summary>
  Public Function deleteContract(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not hasRight("bill_companysetupdelete") Then Return setResponseAccessDenied()
    Try
      d.RemoveParameters()
      d.AddParameter("@ContractKey", parms.item("contractKey"))
      d.ExecNonQuery("sptContractDelete")
      Select Case d.ReturnValue
        Case -1
          appendError("-474", "row", "", "NJAdmin")
      End Select
    Catch ex As Exception
      appendError("-475", "row", "", "NJAdmin")
    End Try
    Return setResponse
  End Function
#End Region

#Region "User Accounts"

  ''' <summary>
  ''' Imports the user accounts of one company from its hosting site and refreshes the local
  ''' active-user count. It sends an SQL request for the company's tUser rows to
  ''' /services/utilities.aspx and expects a reply whose first children run Response, Data, Table.
  ''' Each returned row goes to sptCompanyContactImport under the company's ServerKey. Reply-shape
  ''' errors return -490 to -493; other exceptions report the server and the message.
  ''' </summary>
  Public Function getLatestInfo(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim xmlRequest As New Xml.XmlDocument
    Dim sPage = "/services/utilities.aspx"
    Dim sServer As String = ""
    Dim xmlNode As Xml.XmlNode
    Dim xmlAttributeAuth As Xml.XmlAttribute
    Dim xmlAttributeProcedure As Xml.XmlAttribute
    Dim xmlAttributeAction As Xml.XmlAttribute
    Dim xmlNodeSQL As Xml.XmlNode
    Dim company As ASObject
    Dim server As ASObject
    Dim sSql As String
    Dim strResponse As String
    Dim xmlDoc As XmlDocument
    Dim xmlNodeResponse As XmlElement
    Dim xmlNodeData As XmlElement
    Dim xmlNodeTable As XmlElement
    Dim ds As DataSet

    Dim dv As DataView = Nothing

    Dim xReader As XmlTextReader

    company = GetData(parms.item("companyKey"))
    server = CType(GetServerInfo(company.item("ServerKey")), ASObject)
    sSql = "Select tUser.CompanyKey, userKey, FirstName, LastName, Email, UserID, tUser.Active, Password, Administrator FROM tUser (nolock) "
    ' The site is queried by HostedKey, so the CompanyKey and UserKey in each returned row are the
    ' site's own keys, and the import receives them unchanged.
    sSql = sSql & "WHERE tUser.CompanyKey = " & u.OverrideBlank(company.item("HostedKey"), 0, "")
    sServer = server.item("ServerAddress")
    ' Moves any path stored in the server address onto the page so the post gets a bare host:
    ' "srv01/app" with "/services/utilities.aspx" becomes "srv01" and
    ' "/app/services/utilities.aspx".
    fixSiteAndPage(sServer, sPage)

    xmlNode = xmlRequest.CreateElement("Request")
    xmlAttributeAuth = xmlRequest.CreateAttribute("Authentication")
    xmlAttributeProcedure = xmlRequest.CreateAttribute("Procedure")
    xmlAttributeAction = xmlRequest.CreateAttribute("Action")
    xmlAttributeAuth.Value = "SITE_AUTHENTICATION_KEY"
    xmlAttributeProcedure.Value = "SQL"
    xmlAttributeAction.Value = "ReturnData"
    xmlNode.Attributes.Append(xmlAttributeAuth)
    xmlNode.Attributes.Append(xmlAttributeProcedure)
    xmlNode.Attributes.Append(xmlAttributeAction)
    xmlNodeSQL = xmlRequest.CreateElement("SQL")
    ' The query is placed in a CDATA section, so characters such as < or & inside it need no XML
    ' escaping.
    xmlNodeSQL.AppendChild(xmlRequest.CreateCDataSection(sSql))
    xmlNode.AppendChild(xmlNodeSQL)
    xmlRequest.AppendChild(xmlNode)
    Try
      ' First grab list of users from the site
      ' Ultimately the sql will have to be changed to be a select on the userkeys obtained from this call
      strResponse = ""
      strResponse = u.MS_HTTPPost(sServer, xmlRequest.InnerXml.ToString, sPage, u.OverrideNull(server.item("Port")), u.DBBool(server.item("UseSSL")))
      ' An empty reply is treated as no answer and reported as -490 before any parsing.
      If strResponse = "" Then
        appendError("-490", "row", "", "NJAdmin")
        Return setResponse
      End If

      ds = New DataSet
      xReader = New XmlTextReader(New StringReader(strResponse))
      xmlDoc = New XmlDocument
      xmlDoc.LoadXml(strResponse)
      ' Only the first child at each level is checked, in order. The reply must begin directly
      ' with the Response element, and a mismatch at the root, Data or Table level stops with
      ' -491, -492 or -493.
      If xmlDoc.ChildNodes(0).Name = "Response" Then
        xmlNodeResponse = xmlDoc.ChildNodes(0)
      Else
        appendError("-491", "row", "", "NJAdmin")
        Return setResponse
      End If
      If xmlNodeResponse.ChildNodes(0).Name = "Data" Then
        xmlNodeData = xmlNodeResponse.ChildNodes(0)
      Else
        appendError("-492", "row", "", "NJAdmin")
        Return setResponse
      End If
      If xmlNodeData.ChildNodes(0).Name = "Table" Then
        xmlNodeTable = xmlNodeData.ChildNodes(0)
      Else
        appendError("-493", "row", "", "NJAdmin")
        Return setResponse
      End If
      ' Only the first Table element is loaded into the DataSet, and ds.Tables(0) then holds its
      ' rows.
      ds.ReadXml(New StringReader(xmlNodeTable.OuterXml))
      dv = ds.Tables(0).DefaultView
      For Each drv As DataRowView In dv
        d.RemoveParameters()
        d.AddParameter("@ServerKey", company.item("ServerKey"))
        d.AddParameter("@CompanyKey", drv.Item("CompanyKey"))
        d.AddParameter("@UserKey", drv.Item("UserKey"))
        ' Name is the first and last name joined by one space.
        d.AddParameter("@Name", drv.Item("FirstName") & " " & drv.Item("LastName"))
        d.AddParameter("@Email", drv.Item("Email"))
        d.AddParameter("@UserID", drv.Item("UserID"))
        d.AddParameter("@Password", drv.Item("Password"))
        d.AddParameter("@Administrator", drv.Item("Administrator"))
        d.AddParameter("@Active", drv.Item("Active"))
        d.ExecNonQuery("sptCompanyContactImport")
      Next
    Catch ex As Exception
      appendError("Server:" & sServer & "<br>Error: " & ex.Message, "NJAdmin", "", "")
    End Try

    ' dv is assigned only after the Table element has been read, so the count update is skipped
    ' when the reply never parsed. Filtering on Active=1 makes dv.Count the active total: 12
    ' imported rows with 9 active store 9 in CurrentUserCount.
    If dv IsNot Nothing Then
      dv.RowFilter = "Active=1"

      d.ExecNonQuery(CommandType.Text, "Update tCompany Set CurrentUserCount = " & dv.Count & " Where HostedKey = " & u.OverrideBlank(company.item("HostedKey"), 0, "") & " and ServerKey = " & u.OverrideBlank(company.item("ServerKey"), 0, ""))
    End If


    Return setResponse
  End Function

#End Region

#End Region

#End Region

#Region "Backup And Restore"

  ''' <summary>
  ''' Asks the hosting site to back up one company and email the caller, sending Type
  ''' BackupCompanyFromService, the HostedKey, the caller's userEmail and the client's withPassword
  ''' flag. The reply is not read. As soon as the post returns, the fixed notice is sent back, and
  ''' any exception, including one from GetData or GetServerInfo, becomes -490.
  ''' </summary>
  Public Function BackupDB(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim xmlRequest As New Xml.XmlDocument
    Dim xmlResponse As New Xml.XmlDocument
    Dim xmlNode As Xml.XmlNode
    Dim xmlAttributeType As Xml.XmlAttribute
    Dim xmlAttributeCompanyKey As Xml.XmlAttribute
    Dim xmlAttributeNotifyEmail As Xml.XmlAttribute
    Dim xmlAttributeWithPassword As Xml.XmlAttribute

    Dim strResponse As String
    Dim company As ASObject
    Dim server As ASObject
    Dim ds As DataSet

    ds = New DataSet
    Try
      company = GetData(parms.item("companyKey"))
      server = CType(GetServerInfo(company.item("ServerKey")), ASObject)

      xmlNode = xmlRequest.CreateElement("Request")
      xmlAttributeType = xmlRequest.CreateAttribute("Type")
      xmlAttributeCompanyKey = xmlRequest.CreateAttribute("CompanyKey")
      xmlAttributeNotifyEmail = xmlRequest.CreateAttribute("NotifyEmail")
      xmlAttributeWithPassword = xmlRequest.CreateAttribute("WithPassword")
      xmlAttributeType.Value = "BackupCompanyFromService"
      xmlAttributeCompanyKey.Value = u.OverrideBlank(company.item("HostedKey"))
      xmlAttributeNotifyEmail.Value = userEmail
      xmlAttributeWithPassword.Value = parms.item("withPassword")
      xmlNode.Attributes.Append(xmlAttributeType)
      xmlNode.Attributes.Append(xmlAttributeCompanyKey)
      xmlNode.Attributes.Append(xmlAttributeNotifyEmail)
      xmlNode.Attributes.Append(xmlAttributeWithPassword)
      xmlRequest.AppendChild(xmlNode)

      Dim sProto As String
      Dim sPort As String = ""
      If server.item("UseSSL") Then sProto = "https://" Else sProto = "http://"
      If server.item("Port") <> 80 Then sPort = ":" & server.item("Port").ToString
      strResponse = GALTEVIO.Framework.HTTPService.Send(sProto & server.item("ServerAddress") & sPort & "/services/site_admin.aspx", u.SiteAdminBody(xmlRequest.InnerXml.ToString), HTTPService.HTTPMethod.HTTP_POST)
      data.item("response") = "When the back up is completed successfully, an email will be sent to you."
    Catch ex As Exception
      appendError("-490", "row", "", "NJAdmin")
    End Try

    Return setResponse
  End Function

  ''' <summary>
  ''' Fetches the site's backup log for the company with a GetBackupLog request and returns the
  ''' first table of the reply as backupLog. A reply that yields no tables adds nothing and reports
  ''' no error. A failed post, or a reply that does not load as XML, becomes -490.
  ''' </summary>
  Public Function getBackupLog(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim xmlRequest As New Xml.XmlDocument
    Dim xmlResponse As New Xml.XmlDocument
    Dim xmlNode As Xml.XmlNode
    Dim xmlAttributeType As Xml.XmlAttribute
    Dim xmlAttributeCompanyKey As Xml.XmlAttribute

    Dim strResponse As String
    Dim company As ASObject
    Dim server As ASObject
    Dim ds As DataSet

    ds = New DataSet
    Try
      company = GetData(parms.item("companyKey"))
      server = CType(GetServerInfo(company.item("ServerKey")), ASObject)

      xmlNode = xmlRequest.CreateElement("Request")
      xmlAttributeType = xmlRequest.CreateAttribute("Type")
      xmlAttributeCompanyKey = xmlRequest.CreateAttribute("CompanyKey")
      xmlAttributeType.Value = "GetBackupLog"
      xmlAttributeCompanyKey.Value = u.OverrideBlank(company.item("HostedKey"))
      xmlNode.Attributes.Append(xmlAttributeType)
      xmlNode.Attributes.Append(xmlAttributeCompanyKey)
      xmlRequest.AppendChild(xmlNode)

      Dim sProto As String
      Dim sPort As String = ""
      If server.item("UseSSL") Then sProto = "https://" Else sProto = "http://"
      If server.item("Port") <> 80 Then sPort = ":" & server.item("Port").ToString
      strResponse = GALTEVIO.Framework.HTTPService.Send(sProto & server.item("ServerAddress") & sPort & "/services/site_admin.aspx", u.SiteAdminBody(xmlRequest.InnerXml.ToString), HTTPService.HTTPMethod.HTTP_POST)
      ' ReadXml infers tables from the reply's element structure; only the first inferred table is
      ' passed on.
      ds.ReadXml(New System.IO.StringReader(strResponse))
      If ds.Tables.Count > 0 Then
        addTable(ds.Tables(0), "backupLog")
      End If

    Catch ex As Exception
      appendError("-490", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

#End Region
  ''' <summary>
  ''' Fetches performance figures for one hosted company directly from a server. It is given
  ''' serverKey and hostedKey rather than a local company key, so GetData is not used. The reply is
  ''' read into a DataSet and its first table is returned as performanceList. An empty reply, or one
  ''' with no tables, is reported with the server address.
  ''' </summary>
  Public Function getPerformanceList(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response

    ' Both keys are read with 0 as the OverrideBlank fallback and held as Long.
    Dim iServerKey As Long = u.OverrideBlank(parms.item("serverKey"), 0, "")
    Dim iHostedKey As Long = u.OverrideBlank(parms.item("hostedKey"), 0, "")

    ' Get server data from main
    Dim server As ASObject = CType(GetServerInfo(iServerKey), ASObject)
    Dim sServer As String = server.item("ServerAddress")
    Dim sProto As String
    Dim sPort As String = server.item("Port")
    Dim sUseSSL As Boolean = server.item("UseSSL")

    Dim strServerResponse As String
    Dim xmlServerRequest As New Xml.XmlDocument
    Dim xmlServerResponse As New Xml.XmlDocument
    Dim dsServerResponse As New DataSet

    Dim xmlServerNode As Xml.XmlNode
    Dim xmlServerAttributeType As Xml.XmlAttribute
    Dim xmlServerAttributeCompanyKey As Xml.XmlAttribute

    ' Send get company metrics request to the site
    xmlServerNode = xmlServerRequest.CreateElement("Request")
    xmlServerAttributeType = xmlServerRequest.CreateAttribute("Type")
    xmlServerAttributeCompanyKey = xmlServerRequest.CreateAttribute("CompanyKey")
    xmlServerAttributeType.Value = "CompanyPerformance"
    xmlServerAttributeCompanyKey.Value = iHostedKey
    xmlServerNode.Attributes.Append(xmlServerAttributeType)
    xmlServerNode.Attributes.Append(xmlServerAttributeCompanyKey)
    xmlServerRequest.AppendChild(xmlServerNode)
    If sUseSSL Then sProto = "https://" Else sProto = "http://"

    Try

      strServerResponse = GALTEVIO.Framework.HTTPService.Send(sProto & sServer & ":" & sPort & "/services/site_admin.aspx", u.SiteAdminBody(xmlServerRequest.InnerXml.ToString), HTTPService.HTTPMethod.HTTP_POST)
      If Len(strServerResponse) = 0 Then
        appendError("No Response from " & sServer, "NJAdmin", "", "")
        Return setResponse()
      End If

      dsServerResponse.ReadXml(New System.IO.StringReader(strServerResponse))
      If dsServerResponse.Tables.Count > 0 Then
        addTable(dsServerResponse.Tables(0), "performanceList")
      Else
        appendError("Invalid Return " & sServer & xmlServerResponse.InnerXml, "NJAdmin", "", "")
      End If

    Catch ex As Exception
      appendError("-490", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

  ''' <summary>
  ''' Same request pattern as getPerformanceList, but with Type GetCompanyInfo. The first row of the
  ''' first reply table is converted to an ASObject and added as company. A table with no rows
  ''' throws on Rows(0), and that is reported as -490.
  ''' </summary>
  Public Function getLiveCompanyInfo(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response

    Dim iServerKey As Long = u.OverrideBlank(parms.item("serverKey"), 0, "")
    Dim iHostedKey As Long = u.OverrideBlank(parms.item("hostedKey"), 0, "")

    ' Get server data from main
    Dim server As ASObject = CType(GetServerInfo(iServerKey), ASObject)
    Dim sServer As String = server.item("ServerAddress")
    Dim sProto As String
    Dim sPort As String = server.item("Port")
    Dim sUseSSL As Boolean = server.item("UseSSL")

    Dim strServerResponse As String
    Dim xmlServerRequest As New Xml.XmlDocument
    Dim xmlServerResponse As New Xml.XmlDocument
    Dim dsServerResponse As New DataSet

    Dim xmlServerNode As Xml.XmlNode
    Dim xmlServerAttributeType As Xml.XmlAttribute
    Dim xmlServerAttributeCompanyKey As Xml.XmlAttribute

    ' Send get company info request to the site
    xmlServerNode = xmlServerRequest.CreateElement("Request")
    xmlServerAttributeType = xmlServerRequest.CreateAttribute("Type")
    xmlServerAttributeCompanyKey = xmlServerRequest.CreateAttribute("CompanyKey")
    xmlServerAttributeType.Value = "GetCompanyInfo"
    xmlServerAttributeCompanyKey.Value = iHostedKey
    xmlServerNode.Attributes.Append(xmlServerAttributeType)
    xmlServerNode.Attributes.Append(xmlServerAttributeCompanyKey)
    xmlServerRequest.AppendChild(xmlServerNode)
    If sUseSSL Then sProto = "https://" Else sProto = "http://"

    Try

      strServerResponse = GALTEVIO.Framework.HTTPService.Send(sProto & sServer & ":" & sPort & "/services/site_admin.aspx", u.SiteAdminBody(xmlServerRequest.InnerXml.ToString), HTTPService.HTTPMethod.HTTP_POST)
      If Len(strServerResponse) = 0 Then
        appendError("No Response from " & sServer, "NJAdmin", "", "")
        Return setResponse()
      End If

      dsServerResponse.ReadXml(New System.IO.StringReader(strServerResponse))
      If dsServerResponse.Tables.Count > 0 Then
        data.Add("company", u.getASObjectFromDataRow(dsServerResponse.Tables(0).Rows(0)))
      Else
        appendError("Invalid Return " & sServer & xmlServerResponse.InnerXml, "NJAdmin", "", "")
      End If

    Catch ex As Exception
      appendError("-490", "row", "", "NJAdmin")
    End Try

    Return setResponse

  End Function

  Public Function GetFileStorageFromServer(ByVal sServerAddress As String, ByVal lHostedKey As Long, Optional ByVal page As String = "/services/site_admin.aspx", Optional ByVal Port As Short = 80, Optional ByVal UseSSL As Boolean = False) As Double
    Return 0
  End Function

  ''' <summary>
  ''' Packages the metrics setup only until the client reports it loaded; loadMetrics below does the
  ''' same.
  ''' </summary>
  Public Function loadCompanyPerformance(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not loaded("loaded") Then
      packageSetup(data, , "metrics")
    End If

    Return setResponse

  End Function

  ''' <summary>
  ''' Passes two start and end date pairs and a PrimarySupportKey to sptCompanyUsageGetMetrics
  ''' exactly as sent, without u.DBValue, and returns the rows as companyPerformance.
  ''' </summary>
  Public Function searchCompanyPerformance(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@StartDate1", parms.item("StartDate1"))
    d.AddParameter("@EndDate1", parms.item("EndDate1"))
    d.AddParameter("@StartDate2", parms.item("StartDate2"))
    d.AddParameter("@EndDate2", parms.item("EndDate2"))
    d.AddParameter("@PrimarySupportKey", parms.item("PrimarySupportKey"))
    data.item("companyPerformance") = d.ExecuteDataTable("sptCompanyUsageGetMetrics")
    Return setResponse

  End Function

  Public Function loadMetrics(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    If Not loaded("loaded") Then
      packageSetup(data, , "metrics")
    End If

    Return setResponse

  End Function

  Public Function runMetrics(request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    d.RemoveParameters()
    d.AddParameter("@StartDate", parms.item("StartDate"))
    d.AddParameter("@EndDate", parms.item("EndDate"))
    data.item("metricsList") = d.ExecuteDataTable("spDashboardMetrics")
    data.item("satisfactionList") = d.ExecuteDataTable("spDashboardCustomerSatisfaction")

    Return setResponse

  End Function

#Region "Helpers"

  ''' <summary>
  ''' Splits a server entry that carries a path into a host and a page prefix, changing both ByRef
  ''' arguments. No slash, or a slash at position 0, leaves both unchanged. Example: "srv01/app"
  ''' with "/x.aspx" gives "srv01" and "/app/x.aspx".
  ''' </summary>
  Private Sub fixSiteAndPage(ByRef server As String, ByRef page As String)
    Dim idx As Long
    idx = server.IndexOf("/")
    If idx > 0 Then
      page = server.Substring(idx) & page
      server = server.Substring(0, idx)
    End If
  End Sub

  ''' <summary>
  ''' Reduces a comma list to the tokens that parse as Long after trimming, written back in
  ''' canonical form, so the result holds only digits, minus signs and commas. Example: " 12,
  ''' abc,007, 5x" becomes "12,7". A list with no valid tokens, including an empty string, gives an
  ''' empty string.
  ''' </summary>
  Private Function SafeKeyList(ByVal keys As String) As String
    Dim safeKeys As New List(Of String)
    For Each key As String In keys.Split(","c)
      Dim value As Long
      If Long.TryParse(key.Trim, value) Then safeKeys.Add(value.ToString)
    Next
    Return String.Join(",", safeKeys)
  End Function

  ''' <summary>
  ''' Loads one company row through sptCompanyGet, sending the key as an Int parameter, and converts
  ''' the row with getASObjectFromDataRow; loadCompany uses ExecuteASObject instead.
  ''' </summary>
  Private Function GetData(ByVal CompanyKey As Integer) As ASObject
    Dim company As ASObject

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CompanyKey)
    company = u.getASObjectFromDataRow(d.ExecuteDataRow("sptCompanyGet"))
    Return company

  End Function


  ''' <summary>
  ''' Reads a server row through sptServerGet and returns only what the posting code needs.
  ''' ServerAddress comes from the Address column, Port uses 80 as the OverrideNull fallback, and
  ''' UseSSL goes through DBBool. With no As clause the function returns Object, so callers CType
  ''' the result to ASObject. The local data shadows the inherited one, so the response is not
  ''' touched.
  ''' </summary>
  Private Function GetServerInfo(ByVal ServerKey As Integer)
    Dim data As New ASObject
    Dim dr As DataRow

    d.RemoveParameters()
    d.AddParameter("@ServerKey", CLng(ServerKey))
    dr = d.ExecuteDataRow("sptServerGet")

    data.Item("ServerAddress") = dr("Address")
    data.Item("Port") = u.OverrideNull(dr.Item("Port"), 80)
    data.Item("UseSSL") = u.DBBool(dr.Item("UseSSL"))

    Return data

  End Function

  ''' <summary>
  ''' Business rules shared by saveNewCompany and updateCompanyDetails, checked in order. The first
  ''' failure appends its code and returns False, so at most one validation error is reported per
  ''' save. Non-test accounts need a Client_ContractID that no other non-test company uses (-405 for
  ''' a duplicate, -406 for a blank); test accounts skip both checks. StopWorkingDate is required
  ''' (-408) and must fall on a Tuesday, Wednesday or Thursday (-407).
  ''' </summary>
  Private Function ValidateCompanyInfo(ByVal company As ASObject) As Boolean
    If company.item("TestAccount") = 0 Then
      If u.OverrideBlank(company.item("Client_ContractID"), "").ToString.Length > 0 Then
        d.RemoveParameters()
        ' The contract ID is quoted with its single quotes doubled. The company's own key is
        ' excluded, so re-saving a record with an unchanged ID does not count itself.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text,
                                         "SELECT COUNT(*) AS CompanyCount FROM tCompany (NOLOCK) WHERE ISNULL(TestAccount, 0) = 0 and CompanyKey <> " &
                                         u.OverrideBlank(company.item("CompanyKey"), 0, "") & " and Client_ContractID = '" & company.item("Client_ContractID").ToString.Replace("'", "''") & "'")
        ' When d.Populated is false, the uniqueness test is passed over and validation continues.
        If d.Populated Then
          If dr("CompanyCount") > 0 Then
            appendError("-405", "row") 'another company with this contract id exists
            Return False
          End If
        End If
      Else
        appendError("-406", "row") 'contract id cannot be null
        Return False
      End If
    End If

    ' Example: a Monday stop date fails with -407, and an empty one fails with -408.
    If Len(company.item("StopWorkingDate")) > 0 Then
      u.ValidateDate(company.item("StopWorkingDate"), "")
      If CDate(company.item("StopWorkingDate")).DayOfWeek = DayOfWeek.Tuesday Or CDate(company.item("StopWorkingDate")).DayOfWeek = DayOfWeek.Wednesday Or CDate(company.item("StopWorkingDate")).DayOfWeek = DayOfWeek.Thursday Then
        'Do nothing, day is OK
      Else
        appendError("-407", "row") 'Invalid Stop Working Date (Needs to be Tue, Wed or Thu)
        Return False
      End If
    Else
      appendError("-408", "row") 'Invalid Stop Working Date 
      Return False
    End If

    If company.item("AnnualPaymentRequired") = 1 And company.item("AnnualInvoice") = 0 Then
      appendError("-409", "row") 'Annual payment required must not be checked if invoice is not
      Return False
    End If

    ' CustomNumOfMonths is read with 0 as the OverrideNull fallback, so a custom invoice with no
    ' month count fails as 0 months.
    If company.item("CustomInvoice") = 1 And u.OverrideNull(company.item("CustomNumOfMonths"), 0) < 1 Then
      appendError("-410", "row") 'custom months must be greater than 0
      Return False
    End If

    ' VB's And binds tighter than Or, so this reads TaxExempt = 1 And ((no expiry date And no
    ' override) Or no reason code). A tax-exempt company with the override set and a reason code
    ' passes without an expiry date. Without a reason code it fails with -411, whatever the dates
    ' say.
    If company.item("TaxExempt") = 1 And (u.OverrideNull(company.item("TaxExemptionExpires")).Length <= 0 And company.item("TaxExemptionExpiresOverride") = 0 _
            Or u.OverrideNull(company.item("TaxExemptionReasonCode")).Length <= 0) Then
      appendError("-411", "row") 'if TaxExempt then Tax Exemption Expires Field and TaxExemptionReasonCode are required
      Return False
    End If

    Return True

  End Function

  Private Sub LogMessage(ByVal msg As String)
    If u.GetAppSetting("PublicSiteAddress").Contains("localhost") Then

    Else
      WriteToFile("D:\Websites\Admin Plat\platinum\jaldelio\logs\company.wjlog", Now.ToString & " " & msg, True)
    End If
  End Sub

  Private Sub WriteToFile(ByVal sPath As String, ByVal sText As String, Optional ByVal bAppend As Boolean = False)
    Dim msr As StreamWriter = New StreamWriter(sPath, bAppend)
    If bAppend Then
      msr.WriteLine(sText)
    Else
      msr.Write(sText)
    End If
    msr.Close()
  End Sub

#End Region

End Class
End Namespace
