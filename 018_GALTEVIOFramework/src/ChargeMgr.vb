' Collects card, customer and merchant settings through write-only properties, validates and
' normalizes them, then submits one sale through the InPay Icharge component and exposes the
' result through AuthCode, TransactionID, ApprovedAmount and ResponseCode. Both ProcessCharge
' overloads call ValidateCharge first, which splits the card holder name and zero-pads one-digit
' expiry values, so every property must be set before either overload is called. The parameterless
' overload picks its gateway from CCProcessor, with extra settings for 1, 10 and 28. The Boolean
' overload always uses Payflow Pro with fixed merchant settings and line-item fields. Each failure
' is recorded through ErrorAdd, an overload returns True only when ErrorCount is zero at its end,
' and ErrorHTML renders those messages.
Imports System.Net

Public Class ChargeMgr
  Private mlCheckKey As Long
  Private mlClientKey As Long
  ''' <summary>
  ''' Sent as the gateway InvoiceNumber by the parameterless ProcessCharge only.
  ''' </summary>
  Private msReferenceNumber As String = ""
  ''' <summary>
  ''' Formatted with two decimals when sent, so 12.5 goes out as "12.50"; ValidateCharge rejects
  ''' exactly 0.
  ''' </summary>
  Private mdAmount As Double
  Private msApprovedAmount As String
  ''' <summary>
  ''' Split by ValidateCharge at its first space into msFirstName and msLastName, overwriting any
  ''' values set through FirstName and LastName.
  ''' </summary>
  Private msCardHolderName As String = ""
  Private msFirstName As String = ""
  Private msLastName As String = ""
  Private msAddress As String = ""
  Private msCity As String = ""
  Private msState As String = ""
  Private msPostalCode As String = ""
  Private msComment As String = ""
  Private msCCNumber As String = ""
  Private msExpMonth As String = ""
  Private msExpYear As String = ""
  Private msCVV As String = ""
  Private msAuthCode As String = ""
  Private msCustomerEmail As String = ""
  Private msCustomerPhone As String = ""
  Private msCustomerCountry As String = ""
  Private msCustomerID As String = ""
  ''' <summary>
  ''' Sent as a CurrencyCode config entry only when it differs from this default.
  ''' </summary>
  Private msCurrencyCode As String = "USD"
  ''' <summary>
  ''' Selects gateway handling in ProcessCharge and ValidateCharge: 1, 10 and 28 get specific
  ''' treatment, and any other value is passed straight to Gateway.
  ''' </summary>
  Private mlCCProcessor As Long
  ''' <summary>
  ''' Added as the PARTNER special field for processor 10 when non-empty; CCLoginID can replace it.
  ''' </summary>
  Private msCCPartner As String = "verisign"
  Private msCCLoginID As String = ""
  Private msCCPassword As String = ""
  Private msCCAltURL As String = ""
  Private msANTranKey As String = ""
  Private msANHashSecret As String = ""
  Private mbTestMode As Boolean = False
  ''' <summary>
  ''' Sent as the Comment2 special field on the Payflow Pro paths.
  ''' </summary>
  Private msInvoiceNumber As String = ""
  Private msTransactionID As String = ""
  ''' <summary>
  ''' Stays 0 unless a declined or incomplete response supplies a code.
  ''' </summary>
  Private mlResponseCode As Long = 0
  ''' <summary>
  ''' Set only when the card validator throws in the Boolean ProcessCharge overload.
  ''' </summary>
  Private mbValidationError As Boolean = False
  Private u As New Utilities

  WriteOnly Property CheckKey() As Long
    Set(ByVal Value As Long)
      mlCheckKey = Value
    End Set
  End Property

  WriteOnly Property ClientKey() As Long
    Set(ByVal Value As Long)
      mlClientKey = Value
    End Set
  End Property

  WriteOnly Property ReferenceNumber() As String
    Set(ByVal Value As String)
      msReferenceNumber = Value
    End Set
  End Property

  WriteOnly Property Amount() As Double
    Set(ByVal Value As Double)
      mdAmount = Value
    End Set
  End Property

  WriteOnly Property CardHolderName() As String
    Set(ByVal Value As String)
      msCardHolderName = Value
    End Set
  End Property

  WriteOnly Property FirstName() As String
    Set(ByVal Value As String)
      msFirstName = Value
    End Set
  End Property

  WriteOnly Property LastName() As String
    Set(ByVal Value As String)
      msLastName = Value
    End Set
  End Property

  WriteOnly Property Address() As String
    Set(ByVal Value As String)
      msAddress = Value
    End Set
  End Property

  WriteOnly Property City() As String
    Set(ByVal Value As String)
      msCity = Value
    End Set
  End Property

  WriteOnly Property State() As String
    Set(ByVal Value As String)
      msState = Value
    End Set
  End Property

  WriteOnly Property PostalCode() As String
    Set(ByVal Value As String)
      msPostalCode = Value
    End Set
  End Property

  WriteOnly Property Comment() As String
    Set(ByVal Value As String)
      msComment = Value
    End Set
  End Property

  WriteOnly Property CCNumber() As String
    Set(ByVal Value As String)
      msCCNumber = Value
    End Set
  End Property

  WriteOnly Property ExpMonth() As String
    Set(ByVal Value As String)
      msExpMonth = Value
    End Set
  End Property

  WriteOnly Property ExpYear() As String
    Set(ByVal Value As String)
      msExpYear = Value
    End Set
  End Property

  WriteOnly Property CVV() As String
    Set(ByVal Value As String)
      msCVV = Value
    End Set
  End Property

  Property AuthCode() As String
    Get
      Return msAuthCode
    End Get
    Set(ByVal Value As String)
      msAuthCode = Value
    End Set
  End Property

  Property ApprovedAmount() As String
    Get
      Return msApprovedAmount
    End Get
    Set(ByVal Value As String)
      msApprovedAmount = Value
    End Set
  End Property

  WriteOnly Property CustomerEmail() As String
    Set(ByVal Value As String)
      msCustomerEmail = Value
    End Set
  End Property

  WriteOnly Property CustomerPhone() As String
    Set(ByVal Value As String)
      msCustomerPhone = Value
    End Set
  End Property

  WriteOnly Property CustomerCountry() As String
    Set(ByVal Value As String)
      msCustomerCountry = Value
    End Set
  End Property

  WriteOnly Property CustomerID() As String
    Set(ByVal Value As String)
      msCustomerID = Value
    End Set
  End Property

  WriteOnly Property CCProcessor() As Long
    Set(ByVal Value As Long)
      mlCCProcessor = Value
    End Set
  End Property

  WriteOnly Property CCLoginID() As String
    Set(ByVal Value As String)
      ' A combined "partner|login" value sets both fields, so "PayPal|merch1" gives partner
      ' "PayPal" and login "merch1"; any text after a second "|" is dropped.
      If InStr(Value, "|") > 0 Then
        msCCPartner = Value.Split("|")(0)
        msCCLoginID = Value.Split("|")(1)
      Else
        msCCLoginID = Value
      End If
    End Set
  End Property

  WriteOnly Property CCPartner() As String
    Set(ByVal Value As String)
      msCCPartner = Value
    End Set
  End Property

  WriteOnly Property CCPassword() As String
    Set(ByVal Value As String)
      msCCPassword = Value
    End Set
  End Property

  WriteOnly Property CCAltURL() As String
    Set(ByVal Value As String)
      msCCAltURL = Value
    End Set
  End Property

  WriteOnly Property CurrencyCode() As String
    Set(ByVal Value As String)
      msCurrencyCode = Value
    End Set
  End Property

  WriteOnly Property ANTranKey() As String
    Set(ByVal Value As String)
      msANTranKey = Value
    End Set
  End Property

  WriteOnly Property ANHashSecret() As String
    Set(ByVal Value As String)
      msANHashSecret = Value
    End Set
  End Property

  ''' <summary>
  ''' Passes NormalString through to ErrorGetHTML, so one call can return the collected messages in
  ''' either form.
  ''' </summary>
  ReadOnly Property ErrorHTML(Optional ByVal NormalString As Boolean = False) As String
    Get
      Return u.OverrideBlank(u.ErrorGetHTML(NormalString))
    End Get
  End Property

  WriteOnly Property TestMode() As Boolean
    Set(ByVal Value As Boolean)
      mbTestMode = Value
    End Set
  End Property

  WriteOnly Property InvoiceNumber() As String
    Set(ByVal Value As String)
      msInvoiceNumber = Value
    End Set
  End Property

  Property TransactionID() As String
    Get
      Return msTransactionID
    End Get
    Set(ByVal Value As String)
      msTransactionID = Value
    End Set
  End Property

  ''' <summary>
  ''' Declared as String but backed by a Long, so the code comes back as its decimal text, for
  ''' example "2".
  ''' </summary>
  ReadOnly Property ResponseCode() As String
    Get
      Return mlResponseCode
    End Get
  End Property

  ReadOnly Property ValidationError() As Boolean
    Get
      Return mbValidationError
    End Get
  End Property

  ''' <summary>
  ''' Builds and submits a sale for the gateway chosen by CCProcessor, filling AuthCode,
  ''' TransactionID and ApprovedAmount on approval; it returns False when validation, card checking
  ''' or the gateway response adds an error.
  ''' </summary>
  Public Function ProcessCharge() As Boolean
    Dim cc As New nsoftware.InPay.Icharge
    Dim ccValidator As New nsoftware.InPay.Cardvalidator
    cc.RuntimeLicense = "YOUR_INPAY_RUNTIME_LICENSE"
    ccValidator.RuntimeLicense = cc.RuntimeLicense

    With cc
      ' Set from the raw processor number first, and replaced below by the matching enum value for
      ' processors 1, 10 and 28.
      .Gateway = mlCCProcessor
      .MerchantLogin = msCCLoginID
      .MerchantPassword = msCCPassword

      ' Nothing is sent when validation fails, and the errors it added make the method return
      ' False.
      If ValidateCharge() Then
        .Customer.FirstName = msFirstName
        .Customer.LastName = msLastName
        .Customer.Address = msAddress
        .Customer.City = msCity
        .Customer.State = msState
        .Customer.Zip = msPostalCode
        .Customer.Phone = msCustomerPhone
        .Customer.Country = msCustomerCountry
        .Card.Number = msCCNumber
        ' Safe to convert here because ValidateCharge has confirmed both expiry fields are numeric
        ' and at most two digits.
        .Card.ExpMonth = CInt(msExpMonth)
        .Card.ExpYear = CInt(msExpYear)

        .TransactionAmount = CStr(Format(mdAmount, "0.00"))

        u.logDebug("Credit card transaction amount: " & mdAmount & ";  Credit card transaction amount with decimal formatting: " & CStr(Format(mdAmount, "0.00")))

        .TransactionDesc = msComment
        .InvoiceNumber = msReferenceNumber
        ' USD is not sent explicitly, so it relies on the gateway's own default currency.
        If msCurrencyCode <> "USD" Then
          .Config("CurrencyCode=" & msCurrencyCode)
        End If
        ' CVV is optional and only sent when supplied.
        If Len(msCVV) > 0 Then .Card.CVVData = msCVV

        ' Runs after the common fields are set, so test-mode credentials for Authorize.net
        ' override the merchant login and password assigned above.
        Select Case mlCCProcessor
          Case 1 'Authorize.net
            .Gateway = nsoftware.InPay.IchargeGateways.chgwAuthorizeNet
            If mbTestMode Then
              .MerchantLogin = "YOUR_TEST_API_LOGIN_ID"
              .MerchantPassword = "YOUR_TEST_TRANSACTION_KEY"
              .GatewayURL = "https://test.authorize.net/gateway/transact.dll"
            End If
          Case 10 'Payflow Pro
            .Config("SSLEnabledProtocols=3072")
            .Gateway = nsoftware.InPay.IchargeGateways.chgwPayflowPro
            ' An empty partner leaves the PARTNER field out, and "verisign" is sent when neither
            ' CCPartner nor CCLoginID has changed the default.
            If msCCPartner.Length > 0 Then ' PartneRID field 'VeriSign'
              .AddSpecialField("PARTNER", msCCPartner)
            End If
            .AddSpecialField("user", msCCLoginID)
            .AddSpecialField("Comment2", msInvoiceNumber)
            If mbTestMode Then
              .GatewayURL = "https://pilot-payflowpro.paypal.com"
            End If

          ' Sends the extra customer details that ValidateCharge requires for this processor.
          Case 28 'Paypal Advanced
            .Gateway = nsoftware.InPay.IchargeGateways.chgwPayflowLink
            .Customer.Email = msCustomerEmail
            .Customer.Id = msCustomerID
            .Customer.Phone = msCustomerPhone
            .Customer.Country = msCustomerCountry
        End Select

        ' Checks number and expiry locally before submission, and a thrown exception becomes an
        ' error entry.
        Try
          ccValidator.CardNumber = .Card.Number
          ccValidator.CardExpYear = .Card.ExpYear
          ccValidator.CardExpMonth = .Card.ExpMonth
          ccValidator.ValidateCard()

          'We will actually allow the charge and let the cc company reject it for us
        Catch ex As nsoftware.InPay.InPayException
          u.ErrorAdd("Preauthorization Failed: " & ex.Message)
        End Try

        ' The sale is attempted only when no error has been recorded so far, including errors from
        ' the card check above.
        If u.ErrorCount = 0 Then
          Try
            .Sale()

            ' Decoded because response fields can arrive HTML-encoded or wrapped in quotes; the
            ' plain text is compared with "1" below.
            Dim ResponseCode As String = decodeResponseField(.Response.Code)
            Dim bApproved As Boolean = .Response.Approved
            'Since the code is not a reliable way to determine if approved, we are doing the following check.
            If Not bApproved AndAlso mlCCProcessor = 1 AndAlso ResponseCode = "1" Then bApproved = True

            ' A decline records an error with the gateway's code, text and error details, and
            ' stores the numeric code in mlResponseCode where it can be parsed.
            If Not bApproved Then
              Select Case mlCCProcessor
                Case 1 'Authorize.net
                  'The Ictransaction and Icresponse fields can only be retrieved when we do an actual sale
                  If ResponseCode <> "1" Then
                    u.ErrorAdd("Authorization Failed (Authorize.Net):  Code=" & ResponseCode & " - " & decodeResponseField(.Response.Text) & " (" & decodeResponseField(.Response.ErrorCode) & " - " & decodeResponseField(.Response.ErrorText) & ")")
                    Long.TryParse(ResponseCode, mlResponseCode)
                  End If
                Case 10 'Payflow Pro
                  If u.OverrideBlank(.Response.Code, 0) Then
                    u.ErrorAdd("Authorization Failed (Payflow Pro):  Code=" & .Response.Code & " - " & .Response.Text &
                                   " (" & .Response.ErrorCode & " - " & .Response.ErrorText & ")")
                    mlResponseCode = .Response.Code
                  End If
                Case 28 'Paypal Advanced
                  If .Response.Code <> 0 Then
                    u.ErrorAdd("Authorization Failed (Payflow Link):  Code=" & .Response.Code & " - " & .Response.Text &
                                   " (" & .Response.ErrorCode & " - " & .Response.ErrorText & ")")
                    mlResponseCode = .Response.Code
                  End If
              End Select
            Else
              ' An approval without an approval code is treated as a failure, so callers never get
              ' True with an empty AuthCode from this path.
              If decodeResponseField(cc.Response.ApprovalCode).Length = 0 Then
                u.ErrorAdd("Authorization Failed: Communication issue.  No error and no auth code returned")
                mlResponseCode = u.OverrideBlank(ResponseCode, 0)
              Else
                ' These values are copied only on a complete approval, which ValidateCharge later
                ' relies on to refuse a second charge.
                msAuthCode = decodeResponseField(cc.Response.ApprovalCode)
                msTransactionID = decodeResponseField(cc.Response.TransactionId)
                msApprovedAmount = decodeResponseField(cc.Response.ApprovedAmount)
              End If
            End If
          Catch ex As nsoftware.InPay.InPayException
            ' Response.Data is appended to keep the raw gateway reply beside the exception
            ' message.
            u.ErrorAdd("The Authorization Failed: " & ex.Message & " " & .Response.Data)
          End Try
        End If
      End If
    End With

    cc = Nothing

    ' Success is judged only by ErrorCount, so any error added here or during validation makes the
    ' call fail.
    If u.ErrorCount = 0 Then Return True Else Return False
  End Function

  ''' <summary>
  ''' Sends a Payflow Pro sale with fixed merchant credentials, partner and user, plus single-item
  ''' line fields built from the amount; unlike the other overload, it does not decode response
  ''' fields.
  ''' </summary>
  Public Function ProcessCharge(ByVal isForAdminSite As Boolean) As Boolean
    Dim cc As New nsoftware.InPay.Icharge
    Dim ccValidator As New nsoftware.InPay.Cardvalidator
    cc.RuntimeLicense = "YOUR_INPAY_RUNTIME_LICENSE"
    ccValidator.RuntimeLicense = cc.RuntimeLicense

    ' Applied before any other setting, for every call of this overload.
    cc.Config("SSLEnabledProtocols=3072")
    With cc
      .Gateway = nsoftware.InPay.IchargeGateways.chgwPayflowPro
      .MerchantLogin = "YOUR_MERCHANT_LOGIN"
      .MerchantPassword = "YOUR_MERCHANT_PASSWORD"

      If ValidateCharge() Then
        .Customer.FirstName = msFirstName
        .Customer.LastName = msLastName
        .Customer.Address = msAddress
        .Customer.City = msCity
        .Customer.State = msState
        .Customer.Zip = msPostalCode
        .Card.Number = msCCNumber
        .Card.ExpMonth = CInt(msExpMonth)
        .Card.ExpYear = CInt(msExpYear)

        .TransactionAmount = CStr(Format(mdAmount, "0.00"))
        .TransactionDesc = msComment

        ' Order-level tax, discount, freight and duty fields are always sent as zero with the
        ' tax-exempt flag set.
        .AddSpecialField("TAXAMT", "0.00")
        .AddSpecialField("TAXEXEMPT", "Y")
        .AddSpecialField("DISCOUNT", "0.00")
        .AddSpecialField("FREIGHTAMT", "0.00")
        .AddSpecialField("DUTYAMT", "0.00")
        .AddSpecialField("SHIPFROMZIP", "123450000")
        .AddSpecialField("L_COMMCODE0", "920")
        .AddSpecialField("L_DESC0", "Evrebex")
        .AddSpecialField("L_UPC0", "Evrebex")
        .AddSpecialField("L_QTY0", "1")
        .AddSpecialField("L_UOM0", "PCE")
        ' Line item 0 carries the full amount as unit cost, amount and extended amount with
        ' quantity 1, so 25 gives "25.00" in all three.
        .AddSpecialField("L_COST0", CStr(Format(mdAmount, "0.00")).ToString)
        .AddSpecialField("L_DISCOUNT0", "0.00")
        .AddSpecialField("L_AMT0", CStr(Format(mdAmount, "0.00")))
        .AddSpecialField("L_EXTAMT0", CStr(Format(mdAmount, "0.00")))
        If Len(msCVV) > 0 Then .Card.CVVData = msCVV

        ' Fixed values here replace CCPartner and CCLoginID for this overload.
        .AddSpecialField("PARTNER", "VeriSign")
        .AddSpecialField("USER", "YOUR_PAYFLOW_USER")
        .AddSpecialField("Comment2", msInvoiceNumber)
        If mbTestMode Then
          .GatewayURL = "https://pilot-payflowpro.paypal.com"
        End If

        Try
          ccValidator.CardNumber = .Card.Number
          ccValidator.CardExpYear = .Card.ExpYear
          ccValidator.CardExpMonth = .Card.ExpMonth
          ccValidator.ValidateCard()
        Catch ex As nsoftware.InPay.InPayException
          ' Lets callers separate a rejected card check from a gateway decline through
          ' ValidationError.
          mbValidationError = True
          u.ErrorAdd("Preauthorization Failed: " & ex.Message)
        End Try

        If u.ErrorCount = 0 Then
          Try
            .Sale()
            ' A decline with code 0 adds no error, so the method can still return True with
            ' AuthCode left empty.
            If .Response.Approved = False Then
              If .Response.Code <> 0 Then
                u.ErrorAdd("Authorization Failed (Payflow Pro):  Code=" & .Response.Code & " - " & .Response.Text &
                           " (" & .Response.ErrorCode & " - " & .Response.ErrorText & ")")
                mlResponseCode = .Response.Code
              End If
            Else
              ' Values are stored as received, without decodeResponseField.
              msAuthCode = cc.Response.ApprovalCode
              msTransactionID = cc.Response.TransactionId
            End If
          Catch ex As nsoftware.InPay.InPayException
            u.ErrorAdd("The Authorization Failed: " & ex.Message & " " & .Response.Data)
          End Try
        End If
      End If
    End With

    cc = Nothing

    If u.ErrorCount = 0 Then Return True Else Return False
  End Function

  ''' <summary>
  ''' Trims whitespace after HTML decoding and then strips surrounding quotes, so
  ''' "&amp;quot;ABC123&amp;quot; " becomes ABC123.
  ''' </summary>
  Private Function decodeResponseField(ByVal value As String) As String
    Dim rtnValue As String = u.OverrideBlank(value)
    rtnValue = WebUtility.HtmlDecode(rtnValue).Trim
    ' Only double and single quote characters at either end are removed; quotes inside the value
    ' stay.
    rtnValue = rtnValue.Trim(Chr(34), "'"c)
    Return rtnValue
  End Function

  ''' <summary>
  ''' Records an error for each failed rule and returns False if any error exists; it also changes
  ''' state, filling the first and last names and padding one-digit months and years with a leading
  ''' zero.
  ''' </summary>
  Private Function ValidateCharge() As Boolean
    Dim iSpace As Short

    ' For "Mary Ann Smith" the first space is at 5, so the first name becomes "Mary" and the last
    ' name "Ann Smith"; a name with no space is rejected.
    iSpace = InStr(msCardHolderName, " ")
    If iSpace > 0 Then
      msFirstName = Left(msCardHolderName, iSpace).Trim
      msLastName = Mid(msCardHolderName, iSpace + 1).Trim
    Else
      u.ErrorAdd("The card holder name must have a first and last name")
    End If
    ' Only exactly zero is rejected here; this method does not check for negative amounts.
    If mdAmount = 0 Then
      u.ErrorAdd("The amount charged must not be 0")
    End If
    ' Runs after the split above, so an empty name gets both the first-and-last-name error and
    ' this one.
    u.Required(msCardHolderName, "A Card Holder Name is required")

    u.Required(msAddress, "An address is required")
    u.Required(msPostalCode, "A Zip Code is required")
    If msExpMonth.Length = 0 Then
      u.ErrorAdd("An expiration month is required")
    Else
      ' For a numeric month, "07" and "12" pass, "13" and "00" fail, "7" becomes "07", and three
      ' or more digits are too large.
      If u.ValidateNumber(msExpMonth, "") Then
        If msExpMonth.Length = 2 Then
          If CInt(msExpMonth) > 12 OrElse CInt(msExpMonth) = 0 Then
            u.ErrorAdd("You have entered an invalid expiration month")
          End If
        ElseIf msExpMonth.Length = 1 Then
          If CInt(msExpMonth) = 0 Then u.ErrorAdd("You have entered an invalid expiration month")
          ' Padding runs even after a "0" error, so "0" becomes "00" but the call still fails.
          msExpMonth = "0" & msExpMonth
        Else
          u.ErrorAdd("The expiration month number is too large")
        End If
      Else
        u.ErrorAdd("The expiration month contains invalid characters")
      End If
    End If
    If msExpYear.Length = 0 Then
      u.ErrorAdd("An expiration Year is required")
    Else
      If u.ValidateNumber(msExpYear, "") Then
        ' "5" becomes "05" and "25" is kept, while "2025" fails because only two-digit years are
        ' accepted.
        If msExpYear.Length = 1 Then
          msExpYear = "0" & msExpYear
        ElseIf msExpYear.Length > 2 Then
          u.ErrorAdd("The expense Year number is too large")
        End If
      Else
        u.ErrorAdd("The expiration Year contains invalid characters")
      End If
    End If

    ' A non-empty AuthCode, whether from an earlier approval or set by the caller, blocks a new
    ' charge on the same instance.
    If msAuthCode.Length > 0 Then
      u.ErrorAdd("You can not authorize a charge with an existing authorization code")
    End If

    ' Processor 28 also needs country, email, customer ID and phone, which the parameterless
    ' ProcessCharge sends for that gateway.
    Select Case mlCCProcessor
      Case 28 'Paypal Advanced
        u.Required(msCustomerCountry, "A Country is required for the customer")
        u.Required(msCustomerEmail, "An Email is required for the customer")
        u.Required(msCustomerID, "A Customer ID is required")
        u.Required(msCustomerPhone, "A Phone number is required")
      Case Else
    End Select


    ' Checks the total error count, so errors added before this call also make validation fail.
    If u.ErrorCount > 0 Then
      Return False
    End If

    Return True
  End Function

End Class
