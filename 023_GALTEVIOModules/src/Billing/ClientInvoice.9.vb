' Bills and emails client invoices for requests that arrive as ASObject and are answered through
' the shared response, with each public entry point calling initRequest first and stopping if it
' fails. billInvoice reads an invoice's open balance, creates a receipt for that amount, applies
' it to the invoice and charges the client's card through ProcessCharge, all in one database
' transaction that commits only when every step succeeded. Messages about the charge are fanned
' out by AddCheckStatus to every invoice applied to the receipt and kept in the shared mhtStatus
' table keyed by invoice key text. GetInvoiceStatus and GetList read that table back. getEmailList
' picks a recipient for each invoice, and emailInvoice sends an approved invoice's report file to
' its contact plus extra addresses, then flags and logs it.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports System.Web
Imports ABCUpload6.ABCUpload4
Imports System.Web.UI.WebControls


Namespace Billing
	Partial Public Class ClientInvoice
		Inherits TransactionEntryBase
		Implements GALTEVIO.Framework.IValidation

#Region "Declarations"

#End Region

#Region "CRUD"

		''' <summary>
		''' Pays off an invoice's full open balance by card: receipt insert, receipt application,
		''' card charge, then commit or rollback. When initRequest fails or the invoice row is not
		''' found, response is returned with no status set.
		''' </summary>
		Public Function billInvoice(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response

			' This and the conversions below run before the Try, so a value that cannot be
			' converted raises to the caller rather than becoming a status message.
			Dim lInvoiceKey As Int64 = CType(parms("invoiceKey"), Int64)
            Dim lReceiptKey As Int64

            mlClassKey = CType(parms("ClassKey"), Int64)

            ' The receipt date is used three times below: as check date, as posting date and,
            ' formatted as text, as the deposit ID.
            mdteCheckDate = parms("ReceiptDate")

            Try

                Dim sSQL As String
                Dim drInvoice As DataRow
                Dim bError As Boolean

                ' The open amount treats every null as zero; for example a total of 1000 with 300
                ' received, 50 written off and 100 retainer gives 550.
                sSQL = "Select InvoiceKey, ClientKey, GLCompanyKey, OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) As OpenAmount "
                sSQL += " from tInvoice (nolock) Where InvoiceKey = " & lInvoiceKey

                drInvoice = db.ExecuteDataRow(CommandType.Text, sSQL)

                If db.Populated Then

                    ' The same OverrideNull call is used for the receipt amount and the applied
                    ' amount below, so the guard checks exactly the value that gets charged.
                    Dim dOpenAmount As Double = OverrideNull(drInvoice("OpenAmount"), 0.0, 2)

                    ' A zero or negative balance returns here, before any transaction is opened,
                    ' so nothing needs rolling back.
                    If dOpenAmount <= 0 Then
                        data("status") = "This invoice has no open amount to bill."
                        setEndTime()
                        Return response
                    End If

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    ' The company row is read before the transaction starts; its
                    ' DefaultCashAccountKey becomes the receipt's cash account.
                    Dim drCompany As DataRow = db.ExecuteDataRow("sptCompanyGet")

                    ' From here every path ends in RollbackTransaction or CommitTransaction,
                    ' including the Catch block.
                    db.BeginTransaction()

                    'create a new receipt ******************************************
                    db.RemoveParameters()
                    db.AddParameter("@ClientKey", OverrideNull(drInvoice("ClientKey"), 0))
                    db.AddParameter("@CheckAmount", OverrideNull(drInvoice("OpenAmount"), 0.0, 2))
                    db.AddParameter("@CheckDate", DBValue(mdteCheckDate))
                    db.AddParameter("@PostingDate", DBValue(mdteCheckDate))
                    db.AddParameter("@ReferenceNumber", System.DBNull.Value)
                    db.AddParameter("@Description", System.DBNull.Value)
                    db.AddParameter("@CashAccountKey", OverrideNull(drCompany("DefaultCashAccountKey"), 0))
                    db.AddParameter("@ClassKey", DBValue(mlClassKey, 0))
                    db.AddParameter("@PrepayAccountKey", System.DBNull.Value)
                    ' The deposit ID is the receipt date as month/day/four-digit-year text, so
                    ' every receipt billed for the same date shares one deposit ID.
                    db.AddParameter("@DepositID", mdteCheckDate.ToString("MM/dd/yyyy"))
                    db.AddParameter("@CheckMethodKey", System.DBNull.Value)
                    db.AddParameter("@GLCompanyKey", DBValue(drInvoice("GLCompanyKey"), 0))
                    ' AddIdentity registers the output that GetIdentity reads just after the
                    ' insert to obtain the new receipt key.
                    db.AddIdentity()
                    db.ExecNonQuery("sptCheckInsert")


                    lReceiptKey = OverrideNull(db.GetIdentity(), 0)

                    ' A database error, a negative return value and a missing identity all set the
                    ' same message; only bError decides whether later steps run.
                    If db.ErrorCount = 0 Then
                        If db.ReturnValue < 0 Then
                            data("status") = "An error has occurred when creating the receipt."
                            bError = True
                        End If

                        If lReceiptKey <= 0 Then
                            data("status") = "An error has occurred when creating the receipt."
                            bError = True
                        End If

                    Else
                        data("status") = "An error has occurred when creating the receipt."
                        bError = True
                    End If

                    ' Applies the whole open amount of the new receipt to this invoice, with the
                    ' flag value 1 passed for @NoOverApplyCheck.
                    If bError = False Then
                        db.RemoveParameters()
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@CheckKey", lReceiptKey)

                        db.AddParameter("@InvoiceKey", lInvoiceKey)
                        db.AddParameter("@SalesAccountKey", DBNull.Value)
                        db.AddParameter("@OfficeKey", DBValue(drInvoice("OfficeKey"), 0))
                        db.AddParameter("@DepartmentKey", DBNull.Value)
                        db.AddParameter("@ClassKey", DBValue(mlClassKey, 0))
                        db.AddParameter("@Description", DBNull.Value)
                        db.AddParameter("@Amount", OverrideNull(drInvoice("OpenAmount"), 0.0, 2))
                        db.AddParameter("@Prepay", 0)
                        db.AddParameter("@NoOverApplyCheck", 1)
                        db.AddIdentity()
                        db.ExecNonQuery("sptCheckApplInsert")

                        If db.ErrorCount = 0 Then
                            If db.ReturnValue < 0 Then
                                data("status") = "An error has occurred when creating the receipt."
                                bError = True
                            End If

                            Dim lInvoiceApplKey As Int64

                            ' The application's new key is read only to confirm the insert
                            ' produced a row; it is not used afterwards.
                            lInvoiceApplKey = OverrideNull(db.GetIdentity(), 0)

                            If lInvoiceApplKey <= 0 Then
                                data("status") = "An error has occurred when creating the receipt."
                                bError = True
                            End If


                        Else
                            data("status") = "An error has occurred when creating the receipt."
                            bError = True
                        End If
                    End If

                    ' The charge runs inside the open transaction. Any message it records is
                    ' stored per invoice, and this invoice's message becomes the returned status,
                    ' or an empty string if none was recorded.
                    If bError = False Then
                        If Not ProcessCharge(lReceiptKey) Then bError = True

                        data("status") = GetInvoiceStatus(lInvoiceKey)

                    End If

                    ' A declined or failed charge rolls back the receipt and its application too,
                    ' so no unpaid receipt is left on the invoice.
                    If bError Then
                        db.RollbackTransaction()
                    Else
                        db.CommitTransaction()
                    End If
                End If

            Catch ex As Exception
				' Any exception, including one thrown from ProcessCharge, undoes the whole
				' transaction and replaces the status with a generic message.
				db.RollbackTransaction()
				data("status") = "An unexpected error has occurred when creating the receipt."
			End Try

			setEndTime()

			Return response

		End Function
        ''' <summary>
        ''' Charges the card tied to a receipt and returns True only when the processor approves
        ''' with no error text and the card details have been written back to the receipt; every
        ''' other path returns False. Card data comes from the receipt itself or, when the receipt
        ''' has no card holder and no card number, from the client's company record.
        ''' </summary>
        Private Function ProcessCharge(ByVal CheckKey As Long) As Boolean
            Dim oCharge As New GALTEVIO.Framework.ChargeMgr

            Dim sCustomerAddress As String = ""
            Dim sAddress1 As String = "", sAddress2 As String = "", sAddress3 As String = ""
            Dim lClientKey As Long
            Dim sNameOnCard As String = "", sCity As String = "", sState As String = ""
            Dim sPostalCode As String = ""
            Dim sCCNumber As String = "", sExpMonth As String = "", sExpYear As String = ""
            Dim sCVV As String = ""
            Dim sComment As String = ""
            Dim lCustomerContactKey As Long

            Dim cFunctions As New GALTEVIO.Framework.Functions

            ' When the preference row is missing, the whole With body is skipped and the function
            ' returns False without recording any message.
            Dim dr As DataRow = cFunctions.GetPreferenceRow(companyKey)
            With oCharge
                If Not IsNothing(dr) Then

                    ' Check if there is a credit card processor set up
                    If OverrideNull(dr("CCProcessor"), 0) = 0 Then
                        AddCheckStatus(CheckKey, "You must first set up your credit card processing information")
                        Return False
                    End If

                    ' Processor settings come from the company preferences; the check just above
                    ' guarantees CCProcessor is non-zero here.
                    .CCProcessor = OverrideNull(dr("CCProcessor"), 0)
                    .CCPartner = OverrideNull(dr("CCPartnerID"))
                    .CCLoginID = OverrideNull(dr("CCLoginID"))
                    .CCPassword = OverrideNull(dr("CCPassword"))
                    .CCAltURL = OverrideNull(dr("CCAltURL"))

                    .ANTranKey = OverrideNull(dr("ANTranKey"))
                    .ANHashSecret = OverrideNull(dr("ANHashSecret"))

                    ' get the receipt here
                    db.RemoveParameters()
                    db.AddParameter("@CheckKey", SqlDbType.Int, 16, CheckKey)
                    ' dr is reused: from here it holds the receipt row rather than the preference
                    ' row.
                    dr = db.ExecuteDataRow("sptCheckGet")
                    If db.Populated Then
                        lClientKey = dr("ClientKey")
                        sCCNumber = OverrideNull(dr("CCNumber"))
                        .CustomerCountry = OverrideNull(dr("BCountry"))
                        .CustomerEmail = OverrideNull(dr("Email"))
                        .CustomerID = OverrideNull(dr("ClientID"))
                        .CustomerPhone = OverrideNull(dr("Phone1"))
                        lCustomerContactKey = OverrideNull(dr("CustomerContactKey"), 0)

                        ' The charge amount is the receipt's applied amount, which billInvoice set
                        ' to the invoice's open balance.
                        .Amount = OverrideNull(dr("AppliedAmount"), 0.0, 2)

                        'get billing info here
                        If OverrideNull(dr("CardHolderName")).Length = 0 And OverrideNull(dr("CCNumber")).Length = 0 Then

                            ' Neither card holder nor card number is on the receipt, so billing
                            ' details are taken from the client's company row.
                            db.RemoveParameters()

                            dr = cFunctions.GetCompanyRow(lClientKey)

                            ' The company name is used as the card holder name when the company
                            ' row has none.
                            sNameOnCard = OverrideNull(dr("CardHolderName"), OverrideNull(dr("CompanyName")))

                            ' use billing address
                            If OverrideNull(dr("BillingAddressKey"), 0) > 0 Then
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

                            ' The card number is held encrypted and is decrypted only for the
                            ' charge; it is encrypted again before being saved back.
                            sCCNumber = Decrypt(OverrideNull(dr("CCNumber")), True, False)
                            sExpMonth = OverrideNull(dr("ExpMonth"))
                            sExpYear = OverrideNull(dr("ExpYear"))
                            sCVV = OverrideNull(dr("CVV"))
                        Else

                            ' The receipt already carries card data, so every field, including the
                            ' comment, comes from the receipt row.
                            sNameOnCard = OverrideNull(dr("CardHolderName"))
                            sAddress1 = OverrideNull(dr("Address1"))
                            sAddress2 = OverrideNull(dr("Address2"))
                            sAddress3 = OverrideNull(dr("Address3"))
                            sCity = OverrideNull(dr("City"))
                            sState = OverrideNull(dr("State"))
                            sPostalCode = OverrideNull(dr("PostalCode"))
                            sComment = OverrideNull(dr("Comment"))

                            sCCNumber = Decrypt(OverrideNull(dr("CCNumber")), True, False)
                            sExpMonth = OverrideNull(dr("ExpMonth"))
                            sExpYear = OverrideNull(dr("ExpYear"))
                            sCVV = OverrideNull(dr("CVV"))

                        End If

                        .CardHolderName = sNameOnCard
                        .CCNumber = sCCNumber
                        .City = sCity
                        .State = sState
                        .PostalCode = sPostalCode
                        .Comment = sComment
                        .ExpMonth = sExpMonth
                        .ExpYear = sExpYear
                        .CVV = sCVV

                        ' The three address lines are joined with AppendText, passing a space and
                        ' "<br>" as its separator arguments.
                        sCustomerAddress = sAddress1
                        sCustomerAddress = AppendText(sCustomerAddress, " ", sAddress2, "<br>")
                        sCustomerAddress = AppendText(sCustomerAddress, " ", sAddress3, "<br>")

                        .Address = sCustomerAddress

                    Else
                        ' Execution continues to the charge attempt below with whatever fields
                        ' have been set so far.
                        AddCheckStatus(CheckKey, "No billing information was found for this client")

                    End If


                    ' Three outcomes: the processor call fails, it returns but reports error text,
                    ' or it approves. Only the last writes the card back and returns True.
                    If .ProcessCharge Then
                        If .ErrorHTML().Length > 0 Then
                            AddCheckStatus(CheckKey, .ErrorHTML())
                        Else
                            ' The approval message goes to every invoice on the receipt, so
                            ' billInvoice returns it as the status.
                            AddCheckStatus(CheckKey, "Authorization Code: " & .AuthCode & " Transaction Approved.")

                            db.RemoveParameters()

                            db.AddParameter("@CheckKey", SqlDbType.Int, 16, DBValue(CheckKey))
                            db.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(sNameOnCard))
                            db.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(sAddress1))
                            db.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(sAddress2))
                            db.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(sAddress3))
                            db.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(sCity))
                            db.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(sState))
                            db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(sPostalCode))
                            db.AddParameter("@CustomerContactKey", DBValue(lCustomerContactKey))
                            db.AddParameter("@Comment", SqlDbType.VarChar, 500, DBValue(sComment))

                            ' The card number is re-encrypted before storage; the CVV below is
                            ' passed as null rather than saved.
                            db.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(Encrypt(sCCNumber, True, False, False)))
                            db.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(sExpMonth))
                            db.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(sExpYear))
                            db.AddParameter("@CVV", SqlDbType.VarChar, 10, System.DBNull.Value)
                            db.AddParameter("@AuthCode", SqlDbType.VarChar, 100, DBValue(.AuthCode))
                            ' The reference is the card's last four digits, a dash and the
                            ' authorization code, for example "4242-ABC123".
                            db.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(Right(sCCNumber, 4) & "-" & .AuthCode))
                            db.ExecNonQuery("sptCheckUpdateCC")

                            Return True
                        End If
                    Else
                        AddCheckStatus(CheckKey, .ErrorHTML())
                    End If
                End If
            End With

            ' Reached when the preference row is missing or the charge was not approved.
            Return False

        End Function

        ''' <summary>
        ''' The first message for an invoice key is kept; any later message for the same key is
        ''' ignored.
        ''' </summary>
        Private Sub AddInvoiceStatus(ByVal Key As String, ByVal Msg As String)
            If Not mhtStatus.ContainsKey(Key) Then
                mhtStatus.Add(Key, Msg)
            End If
        End Sub

        ''' <summary>
        ''' Looks up by the key's string form, matching how AddCheckStatus stores keys, and returns
        ''' an empty string when no message exists.
        ''' </summary>
        Private Function GetInvoiceStatus(ByVal lKey As Int64) As String
            If mhtStatus.ContainsKey(Convert.ToString(lKey)) Then
                Return CType(mhtStatus(Convert.ToString(lKey)), String)
            End If

            Return ""
        End Function

        ''' <summary>
        ''' Records one message against every invoice applied to the receipt, as returned by
        ''' sptCheckGetInvoices, so the status can be reported per invoice.
        ''' </summary>
        Private Sub AddCheckStatus(ByVal CheckKey As Long, ByVal Msg As String)

            db.RemoveParameters()
            db.AddParameter("@CheckKey", CheckKey)

            Dim dv As DataView = db.ExecuteDataView("sptCheckGetInvoices")
            If db.Populated Then
                Dim dr As DataRowView
                For Each dr In dv
                    AddInvoiceStatus(OverrideNull(dr("InvoiceKey")), Msg)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the invoice list for msInvoiceKeys, limited to mlClientKey and optionally to one
        ''' GL company, and places it in data("results") with a status column.
        ''' </summary>
        Private Sub GetList()
            Dim sSQL As String
            Dim dv As DataView

            ' With an empty key list nothing is queried and data("results") is left unset.
            If msInvoiceKeys.Length > 0 Then
                sSQL = "SELECT i.InvoiceKey, ISNULL(c.CustomerID,'') + '-' + ISNULL(c.CompanyName,'') AS CompanyName, i.InvoiceNumber, i.InvoiceDate "
                ' Invoices whose status is not 4 get a default message; stored messages from
                ' mhtStatus then replace the status of matching rows.
                sSQL &= " , CASE WHEN i.InvoiceStatus <> 4 THEN 'Invoice is not approved' ELSE '' END AS status "
                sSQL &= " , ISNULL(glc.GLCompanyName, '') AS GLCompanyName, i.ClientKey, ISNULL(i.GLCompanyKey, 0) AS GLCompanyKey "
                sSQL &= " FROM tInvoice i (NOLOCK)"
                sSQL &= " INNER JOIN tCompany c (NOLOCK) ON i.ClientKey = c.CompanyKey"
                sSQL &= " LEFT OUTER JOIN tGLCompany glc (NOLOCK) ON i.GLCompanyKey = glc.GLCompanyKey"
                sSQL &= " WHERE InvoiceKey IN (" & SafeKeyList(msInvoiceKeys) & ")"
                sSQL &= " AND ClientKey = " & mlClientKey
                ' ISNULL maps a missing GL company to 0, so an mlGLCompanyKey of 0 selects
                ' invoices that have no GL company.
                If miUseGLCompany = 1 Then
                    sSQL &= " AND ISNULL(i.GLCompanyKey, 0) = " & mlGLCompanyKey
                End If

                dv = db.ExecuteDataView(CommandType.Text, sSQL)

                Dim drv As DataRowView
                Dim lInvoiceKey As Int64

                For Each drv In dv
                    lInvoiceKey = OverrideNull(drv("InvoiceKey"), 0)
                    If mhtStatus.ContainsKey(lInvoiceKey.ToString) Then
                        drv.BeginEdit()
                        drv("status") = mhtStatus(lInvoiceKey.ToString)
                        drv.EndEdit()
                    End If
                Next

                data("results") = dv.Table

            End If
        End Sub
#End Region

#Region " Email Invoice "

        ''' <summary>
        ''' Returns one row per requested invoice with the recipient name and email for sending it.
        ''' </summary>
        Public Function getEmailList(ByVal request As ASObject) As ASObject
            Dim dtList As DataTable
            Dim sSQL As String

            If Me.initRequest(request, True) = False Then Return response


            Dim sInvoiceKeys As String

            sInvoiceKeys = OverrideBlank(parms("InvoiceKeys"))

            sSQL = ""

            sSQL = "Select i.InvoiceKey, i.InvoiceNumber, i.InvoiceStatus" & vbCrLf
            ' The billing email contact is used when that user has a non-empty email; otherwise
            ' the invoice's primary contact is used, and the name follows the same choice.
            sSQL &= " ,case when isnull(u2.Email, '') = '' " & vbCrLf
            sSQL &= " then u.FirstName + ' ' + u.LastName " & vbCrLf
            sSQL &= " else u2.FirstName + ' ' + u2.LastName " & vbCrLf
            sSQL &= " end as UserName " & vbCrLf
            sSQL &= " ,case when isnull(u2.Email, '') = '' " & vbCrLf
            sSQL &= " then u.Email " & vbCrLf
            sSQL &= " else u2.Email " & vbCrLf
            sSQL &= " end as Email " & vbCrLf

            sSQL &= " from tInvoice i (nolock) " & vbCrLf
            ' Outer joins keep invoices that have no client or contact; their name and email come
            ' back null.
            sSQL &= " Left outer join tCompany cli (nolock) on i.ClientKey = cli.CompanyKey " & vbCrLf
            sSQL &= " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey " & vbCrLf
            sSQL &= " Left outer join tUser u2 (nolock) on cli.BillingEmailContact = u2.UserKey " & vbCrLf
            sSQL &= " Where i.InvoiceKey in (" & SafeKeyList(sInvoiceKeys) & ")"

            db.RemoveParameters()

            dtList = db.ExecuteDataTable(CommandType.Text, sSQL)

            ' The result is returned under the name "table".
            Me.addTable(dtList, "table", "")

            setEndTime()

            Return response

        End Function

		''' <summary>
		''' Emails one approved invoice's report file to its contact and any extra addresses, then
		''' records the emailed flag and logs the event. Each failure case sets its own status
		''' message.
		''' </summary>
		Public Function emailInvoice(ByVal request As ASObject) As ASObject

			If initRequest(request, True) = False Then Return response

			Dim cFunctions As New GALTEVIO.Framework.Functions
            Dim oSession As New DBSession
            ' The loaded session supplies the SMTP settings, the sender address and the user name
            ' for the event log.
            oSession.Load("user", userKey)

            Dim oSMTP As New GALTEVIO.Framework.SMTP(oSession)

            Dim sEmail As String
            Dim lInvoiceKey As Long = CType(parms("invoiceKey"), Long)
            Dim asAdditionalEmails() As String
            Dim sAdditionalEmail As String
            Dim asSingleEmail() As String
            Dim sNameList As String
            Dim sName As String
            Dim sEmailMessage As String = CType(parms("emailMessage"), String)
            Dim iIncludeComment As Short = CType(parms("includeComment"), Short)
            Dim iStatus As Short
            Dim drInvoice As DataRow
            Dim sHeaderComment As String
            Dim sInvoiceNumber As String

            Dim sNewAttachment As String

            Dim mContext As HttpContext = HttpContext.Current

            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", lInvoiceKey)
            drInvoice = db.ExecuteDataRow("sptInvoiceGetContact")

            If Not IsNothing(drInvoice) Then
                sEmail = OverrideNull(drInvoice("Email")) 'lookup the primary contact's email address
                sName = OverrideNull(drInvoice("ContactName")) 'lookup the primary contact's name
                sInvoiceNumber = OverrideNull(drInvoice("InvoiceNumber"))
                sHeaderComment = OverrideNull(drInvoice("HeaderComment"))
                iStatus = OverrideNull(drInvoice("InvoiceStatus"), 0)
                ' InvoiceEmails holds entries separated by "|", each "name:address". An empty
                ' value splits into one empty element, which is why the first element is checked
                ' before the loop.
                asAdditionalEmails = Split(OverrideNull(drInvoice("InvoiceEmails")), "|")

                ' Status 4 is the same value GetList treats as approved.
                If iStatus = 4 Then 'the invoice must be approved before the email can be sent
                    Dim sBody As String
                    sBody = sEmailMessage

                    If iIncludeComment <> 0 Then
                        sBody &= vbCrLf & vbCrLf
                        sBody &= sHeaderComment
                    End If

                    If sEmail.Length > 0 Then
                        'create the attachment
                        sNewAttachment = RunEmailReport(request, lInvoiceKey)

                        ' When no report file was produced, response is returned without a status
                        ' and without calling setEndTime.
                        If sNewAttachment.Length = 0 Then Return response

                        With oSMTP
                            .AddTo(sEmail, sName)
                            sNameList = sName & "(" & sEmail & ")"
                            If asAdditionalEmails(0) <> "" Then
                                For Each sAdditionalEmail In asAdditionalEmails
                                    asSingleEmail = Split(sAdditionalEmail, ":")
                                    ' Each entry is split on ":", with the address in element 1
                                    ' and the display name in element 0.
                                    .AddTo(asSingleEmail(1), asSingleEmail(0))
                                    sNameList &= "; " & asSingleEmail(0) & "(" & asSingleEmail(1) & ")"
                                Next
                            End If

                            .Subject = "Invoice Number: " & sInvoiceNumber
                            .Body = sBody
                            ' The logged-in user's email is the sender; the session's system email
                            ' is used when it is empty.
                            .From = oSession.Session("LoggedEmail")

                            If .From.Length = 0 Then .From = oSession.SystemEmail("system@mailhost.example")

                            ' The report goes into CommonFilePath\report_files when that setting
                            ' exists and SaveReportsLocal evaluates to 0; otherwise it goes into
                            ' the site's own report_files folder.
                            If Len(GetAppSetting("CommonFilePath")) > 0 Then
                                If OverrideBlank(GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                                    .AddAttachment(EndsWith(EndsWith(GetAppSetting("CommonFilePath"), "\") & "report_files", "\") & sNewAttachment)
                                Else
                                    .AddAttachment(EndsWith(mContext.Server.MapPath("report_files"), "\") & sNewAttachment)
                                End If
                            Else
                                .AddAttachment(EndsWith(mContext.Server.MapPath("report_files"), "\") & sNewAttachment)
                            End If

                            ' Only a successful send updates the emailed flag and logs the event,
                            ' and the log lists every recipient gathered in sNameList.
                            If .SendMail("", "", 0) Then
                                data("status") = "Invoice sent"
                                'update emailedDate
                                UpdateEmailedFlag(lInvoiceKey)
                                'log event
                                cFunctions.LogEvent(oSession, "Client Invoice", lInvoiceKey, "Email Sent", 0, "Invoice " & sInvoiceNumber & " was emailed by " & oSession.UserName & " to " & sNameList, "", "", 0)
                            Else
                                data("status") = "Error sending email " & .LastError
                            End If

                        End With

                    Else
                        data("status") = "No Email address was found for the primary contact"
                    End If
                Else
                    data("status") = "Invoice is not approved yet"
                End If
            Else
                ' Reached when sptInvoiceGetContact returns no row for the invoice key.
                data("status") = "No contact was specified for this invoice."
            End If

            setEndTime()

            Return response

		End Function

#End Region

    End Class
End Namespace
