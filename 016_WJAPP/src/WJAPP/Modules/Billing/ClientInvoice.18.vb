' Validates invoices before online payment, lists the chosen invoices with their messages, and
' charges a check's credit card and then records the card details on the check. checkRowForErrors
' loads the invoice's client into mlClientKey, and getList then limits its query to that client.
' Status messages are kept per invoice key as strings in mhtStatus; getList and GetInvoiceStatus
' read them. ProcessCharge takes processor settings from the preference row and card data from the
' check or the client company, calls ChargeMgr, and saves the card data only when the processor
' reports no error.
Imports System.Math
Imports System.Net
Imports System.Web
Imports System.Web.HttpUtility
Imports Aspose.Pdf
Imports Aspose.Pdf.Devices
Imports Aspose.Pdf.Text
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework
Imports cDataAccess = GALTEVIO.Framework.DataAccess
Imports cFunctions = GALTEVIO.Framework.Functions
Imports cUtilities = GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Runs every check in turn, and each failing check overwrites data("status"), so only the last
    ''' failure is returned. For example, an invoice with an open amount of 0 and a status of 3
    ''' returns "Invoice is not approved". Each failure is also passed to AddInvoiceStatus. If no
    ''' invoice row is found, data("status") is not reset, and its prior value is returned.
    ''' </summary>
    Private Function checkRowForErrors(ByVal line As ASObject)
        Dim lKey As Long
        Dim dr As DataRow
        Dim lACHCharge As Long
        Dim sSQL As String
        Dim dOpenAmount As Double
        Dim iPaymentMethod As Integer

        lKey = line("InvoiceKey")
        lACHCharge = line("ACHCharge")
        ' These fields keep the row's class and receipt date at class level, apart from the checks
        ' below.
        mlClassKey = line("ClassKey")
        mdteCheckDate = line("ReceiptDate")

        ' Sets mlClientKey from the invoice itself; getList later uses it to filter by client.
        mlClientKey = f.GetInvoiceRow(lKey)("ClientKey")
        Dim drCompany As DataRow
        drCompany = f.GetCompanyRow(mlClientKey)

        ' The open amount treats null columns as 0, e.g. 500 total - 200 received - 0 writeoff -
        ' 300 retainer = 0, which is then flagged.
        sSQL = "Select InvoiceKey, ClientKey, i.GLCompanyKey, i.OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) As OpenAmount "
        ' Each contact field comes from the billing email contact (u2) when that user has a
        ' non-empty email, and otherwise from the invoice's primary contact (u).
        sSQL &= ", ISNULL(c.BillingEmailContact, i.PrimaryContactKey) as CustomerContactKey "
        sSQL &= " ,case when isnull(u2.Email, '') = '' "
        sSQL &= " then u.FirstName else u2.FirstName end as FirstName "
        sSQL &= " ,case when isnull(u2.Email, '') = '' "
        sSQL &= " then u.LastName else u2.LastName end as LastName "
        sSQL &= " ,case when isnull(u2.Email, '') = '' "
        sSQL &= " then u.Email "
        sSQL &= " else u2.Email "
        sSQL &= " end as Email ,"
        sSQL &= " i.InvoiceStatus "
        sSQL &= " from tInvoice i (nolock) "
        sSQL &= " JOIN tCompany c (nolock) on c.CompanyKey = i.ClientKey "
        sSQL &= " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey "
        sSQL &= " Left outer join tUser u2 (nolock) on c.BillingEmailContact = u2.UserKey "
        sSQL &= " Where InvoiceKey = " & lKey

        dr = db.ExecuteDataRow(CommandType.Text, sSQL)
        If db.Populated Then
            dOpenAmount = OverrideNull(dr("OpenAmount"), 0.0, 2)
            ' iPaymentMethod holds InvoiceStatus; any value other than 4 is reported as not
            ' approved.
            iPaymentMethod = OverrideNull(dr("InvoiceStatus"))

            data("status") = ""

            If dOpenAmount = 0 Then
                data("status") = "The open amount for the invoice is $0.00"
                AddInvoiceStatus(lKey, "The open amount for the invoice is $0.00")
            End If

            If iPaymentMethod <> 4 Then
                data("status") = "Invoice is not approved"
                AddInvoiceStatus(lKey, "Invoice is not approved")
            End If


            ' lACHCharge = 1 marks an ACH payment and 0 a card charge, so the client's matching
            ' receipts flag must be nonzero.
            If OverrideBlank(drCompany("ACHReceipts"), 0, "") = 0 And lACHCharge = 1 Then
                data("status") = "This Client is not setup to Allow ACH Payments Online"
                AddInvoiceStatus(lKey, "This Client is not setup to Allow ACH Payments Online")
            End If

            If OverrideBlank(drCompany("CCReceipts"), 0, "") = 0 And lACHCharge = 0 Then
                data("status") = "This Client is not setup to Allow Credit Card Charges Online"
                AddInvoiceStatus(lKey, "This Client is not setup to Allow Credit Card Charges Online")
            End If
        End If
        Return data("status")
    End Function

    ''' <summary>
    ''' Builds the "invoices" table from the comma-separated invoiceKeys. When invoiceKeys is empty,
    ''' nothing is added.
    ''' </summary>
    Private Sub getList()
        Dim sSQL As String
        Dim dvInvoices As DataView
        Dim drv As DataRowView
        Dim lInvoiceKey As Long

        If invoiceKeys.Length > 0 Then

            Dim keyList As New List(Of String)
            ' Each part is trimmed of spaces and single quotes and parsed as a Long, and parts
            ' that fail are dropped. For example, "'12', 15,abc" yields 12,15. Only the parsed
            ' numbers reach the IN list.
            For Each sPart As String In invoiceKeys.Split(","c)
                Dim lPart As Long
                If Long.TryParse(sPart.Trim().Trim("'"c), lPart) Then
                    keyList.Add(lPart.ToString())
                End If
            Next
            If keyList.Count = 0 Then
                ' With no valid key, "0" keeps the IN clause well-formed.
                keyList.Add("0")
            End If

            sSQL = "SELECT i.InvoiceKey, ISNULL(c.CustomerID,'') + '-' + ISNULL(c.CompanyName,'') AS CompanyName, i.InvoiceNumber, i.InvoiceDate "
            ' The SQL status shows only the approval message; entries in mhtStatus replace it
            ' below.
            sSQL &= " , CASE WHEN i.InvoiceStatus <> 4 THEN 'Invoice is not approved' ELSE '' END AS status "
            sSQL &= " , ISNULL(glc.GLCompanyName, '') AS GLCompanyName, i.ClientKey, ISNULL(i.GLCompanyKey, 0) AS GLCompanyKey "
            sSQL &= " FROM tInvoice i (NOLOCK)"
            sSQL &= " INNER JOIN tCompany c (NOLOCK) ON i.ClientKey = c.CompanyKey"
            sSQL &= " LEFT OUTER JOIN tGLCompany glc (NOLOCK) ON i.GLCompanyKey = glc.GLCompanyKey"
            sSQL &= " WHERE InvoiceKey IN (" & String.Join(",", keyList) & ")"
            sSQL &= " AND ClientKey = " & mlClientKey
            If miUseGLCompany = 1 Then 'ONLY DETERMINE A GLCOMPANY IF IS A COMPANY EXPECTING A SPECIFIC GLCOMPANYKEY
                ' A null GL company is compared as 0, so it matches only when mlGLCompanyKey is 0.
                sSQL &= " AND ISNULL(i.GLCompanyKey, 0) = " & mlGLCompanyKey
            End If
            dvInvoices = db.ExecuteDataView(CommandType.Text, sSQL)


            For Each drv In dvInvoices
                lInvoiceKey = OverrideNull(drv("InvoiceKey"), 0)

                ' mhtStatus is keyed by the key as a string, so the Long is converted before
                ' lookup.
                If mhtStatus.ContainsKey(lInvoiceKey.ToString) Then
                    drv.BeginEdit()
                    drv("status") = mhtStatus(lInvoiceKey.ToString)
                    drv.EndEdit()
                End If


            Next

            addTable(dvInvoices.Table, "invoices")

        End If

    End Sub

    ''' <summary>
    ''' Returns the stored message for the invoice, or "" when none was recorded. The key is
    ''' converted with CStr to match how mhtStatus is keyed.
    ''' </summary>
    Private Function GetInvoiceStatus(lKey As Long) As String
        If mhtStatus.ContainsKey(CStr(lKey)) Then
            Return mhtStatus(CStr(lKey))
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Charges the check's applied amount and returns True only when no processor error was
    ''' recorded, after saving card and address data through sptCheckUpdateCC. Only failures
    ''' reported by the processor call set bChargeError. Messages for the check go to
    ''' AddCheckStatus.
    ''' </summary>
    Private Function ProcessCharge(ByVal CheckKey As Long) As Boolean

        Dim oCharge As New GALTEVIO.Framework.ChargeMgr
        Dim sAddress As String = ""
        Dim sAddress1 As String = ""
        Dim sAddress2 As String = ""
        Dim sAddress3 As String = ""
        Dim sCity As String = ""
        Dim sState As String = ""
        Dim sPostalCode As String = ""
        Dim sCountry As String = ""
        Dim lContactKey As Long
        Dim sComment As String = ""
        Dim sCCNumber As String = ""
        Dim sExpMonth As String = ""
        Dim sExpYear As String = ""
        Dim sCVV As String = ""
        Dim sAuthCode As String = ""
        Dim sCardHolderName As String = ""
        Dim f As New GALTEVIO.Framework.Functions
        Dim dr As DataRow
        Dim lClientKey As Long
        Dim lBillingAddress As Long
        ' oc refers to the same ChargeMgr object as oCharge.
        Dim oc = oCharge
        Dim bChargeError As Boolean = False
        Dim approvedAmount As Double

        dr = f.GetPreferenceRow(companyKey)
        If Not IsNothing(dr) Then

            ' A CCProcessor of 0 means no processor is configured, so the method stops before
            ' loading the check.
            If OverrideNull(dr("CCProcessor"), 0) = 0 Then
                AddCheckStatus(CheckKey, "You must first set up your credit card processing information")
                Return False
            End If

            oc.CCProcessor = OverrideNull(dr("CCProcessor"), 0)
            oc.CCPartner = OverrideNull(dr("CCPartnerID"))
            oc.CCLoginID = OverrideNull(dr("CCLoginID"))
            oc.CCPassword = OverrideNull(dr("CCPassword"))
            oc.CCAltURL = OverrideNull(dr("CCAltURL"))
            oc.ANTranKey = OverrideNull(dr("ANTranKey"))
            oc.ANHashSecret = OverrideNull(dr("ANHashSecret"))

            ' Parameters left on the shared db object are cleared before each stored procedure
            ' call.
            db.RemoveParameters()
            db.AddParameter("@CheckKey", SqlDbType.Int, 16, CheckKey)
            dr = db.ExecuteDataRow("sptCheckGet")

            If db.Populated Then
                lClientKey = dr("ClientKey")
                sCCNumber = OverrideNull(dr("CCNumber"))
                oc.CustomerCountry = OverrideNull(dr("BCountry"))
                oc.CustomerEmail = OverrideNull(dr("Email"))
                oc.CustomerID = OverrideNull(dr("ClientID"))
                oc.CustomerPhone = OverrideNull(dr("Phone1"))
                lContactKey = OverrideNull(dr("CustomerContactKey"), 0)
                oc.Amount = OverrideNull(dr("AppliedAmount"), 0, 2)

                ' The applied amount is kept apart so it can be compared with the amount the
                ' processor approves.
                approvedAmount = OverrideNull(dr("AppliedAmount"), 0, 2)

                'Determine if the card holder and Credit card # are coming from the tCompany table
                If OverrideNull(dr("CardHolderName")).Length = 0 And OverrideNull(dr("CCNumber")).Length = 0 Then
                    db.RemoveParameters()
                    dr = f.GetCompanyRow(lClientKey)
                    ' Falls back to the company name when the company row has no card holder name.
                    sCardHolderName = OverrideNull(dr("CardHolderName"), OverrideNull(dr("CompanyName")))
                    'Build the billing address 
                    lBillingAddress = OverrideNull(dr("BillingAddressKey"), 0)
                    ' A BillingAddressKey above 0 selects the DB-prefixed billing address columns,
                    ' and otherwise the D-prefixed columns are used.
                    If lBillingAddress > 0 Then
                        sAddress1 = OverrideNull(dr("DBAddress1"))
                        sAddress2 = OverrideNull(dr("DBAddress2"))
                        sAddress3 = OverrideNull(dr("DBAddress3"))
                        sCity = OverrideNull(dr("DBCity"))
                        sState = OverrideNull(dr("DBState"))
                        sPostalCode = OverrideNull(dr("DBPostalCode"))
                    Else
                        sAddress1 = OverrideNull(dr("DAddress1"))
                        sAddress2 = OverrideNull(dr("DAddress2"))
                        sAddress3 = OverrideNull(dr("DAddress3"))
                        sCity = OverrideNull(dr("DCity"))
                        sState = OverrideNull(dr("DState"))
                        sPostalCode = OverrideNull(dr("DPostalCode"))
                    End If

                    ' Stored card numbers are encrypted, so they are decrypted before being passed
                    ' to the processor.
                    sCCNumber = Decrypt(OverrideNull(dr("CCNumber")), True)
                    sExpMonth = OverrideNull(dr("ExpMonth"))
                    sExpYear = OverrideNull(dr("ExpYear"))
                    sCVV = OverrideNull(dr("CVV"))
                Else
                    sCardHolderName = OverrideNull(dr("CardHolderName"))
                    sAddress1 = OverrideNull(dr("Address1"))
                    sAddress2 = OverrideNull(dr("Address2"))
                    sAddress3 = OverrideNull(dr("Address3"))
                    sCity = OverrideNull(dr("City"))
                    sState = OverrideNull(dr("State"))
                    sPostalCode = OverrideNull(dr("PostalCode"))
                    ' Only this branch takes a comment; with company-sourced data the comment
                    ' stays "".
                    sComment = OverrideNull((dr("Comment")))

                    sCCNumber = Decrypt(OverrideNull(dr("CCNumber")), True)
                    sExpMonth = OverrideNull(dr("ExpMonth"))
                    sExpYear = OverrideNull(dr("ExpYear"))
                    sCVV = OverrideNull(dr("CVV"))
                End If
                oc.CardHolderName = sCardHolderName
                oc.CCNumber = sCCNumber
                oc.City = sCity
                oc.State = sState
                oc.PostalCode = sPostalCode
                oc.Comment = sComment
                oc.ExpMonth = sExpMonth
                oc.ExpYear = sExpYear
                oc.CVV = sCVV

                ' The setting is compared case-insensitively with "true"; any other value leaves
                ' test mode at its default.
                If GetAppSetting("CreditCardTestMode").ToLower = "true" Then
                    oc.TestMode = True
                End If

                sAddress = sAddress1
                sAddress = AppendText(sAddress, " ", sAddress2, "<br>")
                sAddress = AppendText(sAddress, " ", sAddress3, "<br>")
                oc.Address = sAddress
            Else
                AddCheckStatus(CheckKey, "No billing information was found for this client")
            End If
            Dim approvedAuthCode As String = String.Empty
            If oc.ProcessCharge() Then
                ' Even when ProcessCharge returns True, a non-empty ErrorHTML is treated as a
                ' failed charge.
                If oc.ErrorHTML().Length > 0 Then
                    AddCheckStatus(CheckKey, oc.ErrorHTML())
                    bChargeError = True
                Else
                    'Check to see if we are in TestMode for Amount approved returned
                    If hasCustomization("CCAmountApprovedTest") Then
                        ' The CCAmountApprovedTest customization lowers the approved amount by 100
                        ' so that the mismatch path below runs.
                        oc.ApprovedAmount = CDbl(oc.ApprovedAmount) - 100
                    End If

                    AddCheckStatus(CheckKey, "Authorization Code: " & oc.AuthCode & " Transaction Approved. Transaction ID:" & oc.TransactionID & " Approved Amount:" & oc.ApprovedAmount.ToString)
                    approvedAuthCode = oc.AuthCode
                    f.LogEvent(userKey, "Charge Credit Cards", CheckKey, "Credit Card Receipt", 0, "Authorization Code: " & oc.AuthCode & " Transaction Approved. Transaction ID:" & oc.TransactionID & " Approved Amount:" & oc.ApprovedAmount.ToString)
                    If OverrideBlank(oc.ApprovedAmount, "") <> "" Then
                        ' A partial approval, e.g. 150.00 approved against 250.00 applied, sends
                        ' both amounts to updateCheckWithDifferentApprovedAmount.
                        If OverrideBlank(Double.Parse(oc.ApprovedAmount), 0, "", 2) <> approvedAmount Then
                            Me.updateCheckWithDifferentApprovedAmount(CheckKey, oc.ApprovedAmount, approvedAmount)
                        End If
                    End If

                End If
            Else
                AddCheckStatus(CheckKey, oc.ErrorHTML())
                appendError(oc.ErrorHTML())
                bChargeError = True
            End If
        End If


        If Not bChargeError Then
            db.RemoveParameters()
            db.AddParameter("@CheckKey", SqlDbType.Int, 16, DBValue(CheckKey))
            db.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(sCardHolderName))
            db.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(sAddress1))
            db.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(sAddress2))
            db.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(sAddress3))
            db.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(sCity))
            db.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(sState))
            db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(sPostalCode))
            db.AddParameter("@CustomerContactKey", DBValue(lContactKey))
            db.AddParameter("@Comment", SqlDbType.VarChar, 500, DBValue(sComment))
            ' The card number is encrypted again before it is stored, matching the decrypt on
            ' read.
            db.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(Encrypt(sCCNumber, True)))
            db.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(sExpMonth))
            db.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(sExpYear))
            ' CVV is written as null and is not kept after the charge.
            db.AddParameter("@CVV", SqlDbType.VarChar, 10, DBNull.Value)
            db.AddParameter("@AuthCode", SqlDbType.VarChar, 100, DBValue(oc.AuthCode))
            ' The reference joins the card's last four digits with the auth code, e.g. a card
            ' ending 1234 with auth code XY9 gives "1234-XY9".
            db.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(Right(sCCNumber, 4) & "-" & oc.AuthCode))
            db.ExecNonQuery("sptCheckUpdateCC")

            Return True
        Else
            oCharge = Nothing
            Return False
        End If

    End Function

End Class
End Namespace
