' Exposes remote-callable VAT operations for the GL module: loading the VAT screen, storing the
' VRN, totalling GL accounts into VAT return box values, and forwarding obligation, return,
' liability, payment, submission, fraud-header and test calls to the framework HMRC object. Each
' public entry point first calls initRequest, which fills the inherited parms, data, companyKey
' and userKey that later steps read, and ends with setResponse. Private overloads taking
' (companyKey, userKey, criteria) make the actual service call, copy HasAuthToken into data and
' return the service's apiResponse. Both loadModule and the public wrappers reuse these overloads.
' Problems are reported through appendError rather than by returning early.
Imports System.Web.HttpUtility
Imports WJAPP.WJAPP
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.GL
Public Class VAT : Inherits GALTEVIO.Framework.RemoteObjectHandler
  ''' <summary>
  ''' Builds the screen's starting state and, when parms("method") is a positive number, also runs
  ''' one service call chosen by that number. The screen can therefore reload with a call result
  ''' already in data.
  ''' </summary>
  Public Function loadModule(ByVal request As ASObject) As ASObject

    ' Nothing else runs unless initRequest succeeds, because parms and data are only usable after
    ' it. The access check comes second and also returns early.
    If Not initRequest(request) Then Return response

    If Not checkAccess() Then Return setResponseAccessDenied()

    ' Package setup runs only while loaded("loaded") is false, with empty command, module and
    ' field and the fixed type string.
    If Not loaded("loaded") Then
      Dim command As String = ""
      Dim [module] As String = ""
      Dim field As String = ""
      Dim type As String = "hmrc|gl.vat.mtd_options"
      packageSetup(data, command, [module], field, type)
    End If

    Dim vrn As String = u.OverrideBlank(parms("vrn"))
    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    Dim si As ASObject = parms("screenVars")

    data.Add("VRN", o.VRN)
    data.Add("HasAuthToken", o.HasAuthToken)

    ' Test mode is true only when the app setting is exactly the text "True". "true", "1" or a
    ' missing setting all give False.
    If u.OverrideBlank(u.GetAppSetting("HMRC_TEST_MODE")) = "True" Then
      data.Add("testMode", True)
    Else
      data.Add("testMode", False)
    End If


    ' A new GUID deviceId is added only when screenVars has none. When the client already sent
    ' one, data carries no deviceId and the client keeps its own.
    If u.OverrideBlank(si("deviceId")).Length = 0 Then
      Dim d As String = System.Guid.NewGuid().ToString
      data.Add("deviceId", d)
    End If

    ' A missing, zero or negative method skips this block. A value above 6 still decrypts state
    ' and echoes criteria, but adds no apiResponse.
    If u.OverrideBlank(parms("method"), 0L) > 0 Then

      Dim s As String = parms("state")

      Dim serialiser As New WJsonSerializer
      ' The state parameter must be text produced by the matching u.Encrypt of a JSON object; it
      ' is decrypted and then deserialised into criteria.
      Dim criteria As ASObject = serialiser.DeserializeObject(u.Decrypt(s))

      ' Criteria and screenVars are wrapped into the shape the private overloads expect. The
      ' fraud-header overload reads criteria("screenVars") from this object.
      Dim cParams As ASObject = New ASObject
      cParams.Add("criteria", criteria)
      cParams.Add("screenVars", si)

      Select Case u.OverrideBlank(parms("method"), 0L)
        Case 1
          data.Add("apiResponse", Me.getVatObligations(companyKey, userKey, cParams))
        Case 2
          data.Add("apiResponse", Me.getVatReturn(companyKey, userKey, cParams))
        Case 3
          data.Add("apiResponse", Me.getVatLiabilities(companyKey, userKey, cParams))
        Case 4
          data.Add("apiResponse", Me.getVatPayments(companyKey, userKey, cParams))
        Case 5
          data.Add("apiResponse", Me.submitVatReturn(companyKey, userKey, cParams))
        Case 6
          data.Add("apiResponse", Me.getFraudHeaderValidation(companyKey, userKey, cParams))
      End Select

      ' The decrypted criteria is sent back as a plain object, after any apiResponse.
      data.Add("criteria", cParams("criteria"))

    End If

    Return setResponse()

  End Function
  ''' <summary>
  ''' Reads the upper-case "VRN" key, unlike loadModule's "vrn". The new value is kept only through
  ''' the VRN property setter of a fresh HMRC object.
  ''' </summary>
  Public Function updateVRN(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim vrn As String = u.OverrideBlank(parms("VRN"))

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.VRN = vrn
    Return setResponse()

  End Function

  ''' <summary>
  ''' Computes the nine VAT return figures from GL accounts named in parms("glAccounts"). Boxes 3
  ''' and 5 are derived rather than read. For example, Box1 100 and Box2 20 give totalVatDue 120;
  ''' with Box4 30, netVatDue is 90.
  ''' </summary>
  Public Function getVatReturnValues(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim retrn As ASObject = New ASObject
    Dim criteria As ASObject = parms("criteria")
    Dim glAccounts As ASObject = parms("glAccounts")
    Dim periodKey As String = u.OverrideBlank(criteria("periodKey"))
    ' A missing From or To falls back to a far-off date. With either one missing, the span exceeds
    ' 366 days and the request is rejected below.
    Dim start As Date = u.OverrideBlank(criteria("From"), #1/2/1900#)
    Dim endDate As Date = u.OverrideBlank(criteria("To"), #12/31/2079#)

    '-Check if more than 1 year is given
    If DateDiff(DateInterval.Day, start, endDate) > 366 Then
      ' 366 days is allowed so a leap-year period passes. From 1 Jan to 1 Feb of the next year is
      ' 397 days and gets this error.
      appendError("The to/from dates must be less than one year", "row")
    Else

      'vatDueSales
      retrn("vatDueSales") = getGLAmount(u.OverrideBlank(glAccounts("Box1GLAccountKey"), "-2"), start, endDate)

      'vatDueAcquisitions
      retrn("vatDueAcquisitions") = getGLAmount(u.OverrideBlank(glAccounts("Box2GLAccountKey"), "-2"), start, endDate)

      'totalVatDue
      retrn("totalVatDue") = retrn("vatDueSales") + retrn("vatDueAcquisitions")

      'vatReclaimedCurrPeriod
      retrn("vatReclaimedCurrPeriod") = getGLAmount(u.OverrideBlank(glAccounts("Box4GLAccountKey"), "-2"), start, endDate)

      'netVatDue
      retrn("netVatDue") = retrn("totalVatDue") - retrn("vatReclaimedCurrPeriod")

      'totalValueSalesExVAT
      retrn("totalValueSalesExVAT") = getGLAmount(u.OverrideBlank(glAccounts("Box6GLAccountKey"), "-2"), start, endDate)

      'totalValuePurchasesExVAT
      retrn("totalValuePurchasesExVAT") = getGLAmount(u.OverrideBlank(glAccounts("Box7GLAccountKey"), "-2"), start, endDate)

      'totalValueGoodsSuppliedExVAT
      retrn("totalValueGoodsSuppliedExVAT") = getGLAmount(u.OverrideBlank(glAccounts("Box8GLAccountKey"), "-2"), start, endDate)

      'Total Ex Vat on acquisitions
      retrn("totalAcquisitionsExVAT") = getGLAmount(u.OverrideBlank(glAccounts("Box9GLAccountKey"), "-2"), start, endDate)

    End If

    ' On the date error retrn is still an empty object, so the client always receives a "return"
    ' key.
    data.Add("return", retrn)

    Return setResponse()

  End Function

  ''' <summary>
  ''' Returns the sum of CAmount over every transaction of each comma-separated account key in the
  ''' date range, on a cash basis. For "10,12", two requests are made and both accounts' totals are
  ''' added into one figure.
  ''' </summary>
  Private Function getGLAmount(glAccountKeys As String, startDate As Date, endDate As Date) As Double

    Dim wc As New Modules.Common.Common
    Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
    Dim rtrn As ASObject
    Dim glAccountKey As Long
    Dim total As Double = 0

    'Loop through each onf the comma separated GL Accounts given
    Dim gl As String() = glAccountKeys.Split(",")
    For Each acc As String In gl

      ' Each piece is converted implicitly to Long, so a blank or non-numeric piece, such as one
      ' left by a trailing comma, throws here.
      glAccountKey = acc

      'Setup Request
      Call ro.addParam("GLAccountKey", glAccountKey)
      Call ro.addParam("StartDate", startDate)
      Call ro.addParam("EndDate", endDate)
      ' CashBasis 1 is sent for every account, so every box is totalled on the same basis.
      Call ro.addParam("CashBasis", 1)

      'Get the GL Transactions
      wc.isSynchronous = True
      wc.companyKey = companyKey
      wc.userKey = userKey
      rtrn = wc.getGLTransactionsVat(ro)

      dt = rtrn("data")("GLTransactions")
      ' An account with no GLTransactions table adds nothing, and the loop moves on to the next
      ' key.
      If dt IsNot Nothing Then

        For Each r As DataRow In dt.Rows
          total += u.OverrideBlank(r("CAmount"))
        Next
      End If

    Next

    Return total

  End Function


  ''' <summary>
  ''' Public wrappers pass the whole parms object as criteria, unlike loadModule, which passes its
  ''' cParams built from decrypted state.
  ''' </summary>
  Public Function getVatObligations(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    data.Add("apiResponse", Me.getVatObligations(companyKey, userKey, parms))

    Return setResponse()

  End Function
  ''' <summary>
  ''' Runs the obligations call on a new HMRC object and returns its apiResponse even when errors
  ''' occurred. The caller still stores it alongside the error.
  ''' </summary>
  Private Function getVatObligations(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.getVatObligations(criteria)
    ' Read after the call, so data reflects the token state that follows it.
    data("HasAuthToken") = o.HasAuthToken
    Dim serviceResponse As ASObject = o.data("apiResponse")

    If o.errorsExist Then
      ' A generic message replaces the service's own errors; this same pattern is repeated for
      ' returns, liabilities and payments.
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return serviceResponse

  End Function


  Public Function getVatReturn(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    data.Add("apiResponse", Me.getVatReturn(companyKey, userKey, parms))

    Return setResponse()

  End Function
  Private Function getVatReturn(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.getVatReturn(criteria)
    data("HasAuthToken") = o.HasAuthToken
    Dim serviceResponse As ASObject = o.data("apiResponse")

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return serviceResponse

  End Function

  Public Function getVatLiabilities(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    data.Add("apiResponse", Me.getVatLiabilities(companyKey, userKey, parms))

    Return setResponse()

  End Function
  Private Function getVatLiabilities(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.getVatLiabilities(criteria)
    data("HasAuthToken") = o.HasAuthToken
    Dim serviceResponse As ASObject = o.data("apiResponse")

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return serviceResponse

  End Function

  Public Function getVatPayments(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    data.Add("apiResponse", Me.getVatPayments(companyKey, userKey, parms))

    Return setResponse()

  End Function
  Private Function getVatPayments(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.getVatPayments(criteria)
    data("HasAuthToken") = o.HasAuthToken
    Dim serviceResponse As ASObject = o.data("apiResponse")

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return serviceResponse

  End Function

  Public Function submitVatReturn(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    data.Add("apiResponse", Me.submitVatReturn(companyKey, userKey, parms))

    Return setResponse()

  End Function
  Private Function submitVatReturn(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.submitVatReturn(criteria)
    data("HasAuthToken") = o.HasAuthToken
    Dim serviceResponse As ASObject = o.data("apiResponse")

    If o.errorsExist Then
      ' Unlike the other calls, a submission shows the first service error's own message. This
      ' relies on Errors holding at least one entry whenever errorsExist is true.
      appendError(o.Errors(0)("message"), "row")
    End If

    Return serviceResponse

  End Function

  ''' <summary>
  ''' Drops the stored token and then reports HasAuthToken, so the client can update its logged-in
  ''' state from the response.
  ''' </summary>
  Public Function hmrcLogout(request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.removeToken()
    data("HasAuthToken") = o.HasAuthToken

    Return setResponse()

  End Function

  Public Function apiGetHelloWorld(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    ' The test endpoints pass a third constructor argument. They do not refresh HasAuthToken in
    ' data.
    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey, "HelloWorld")
    o.getHelloWorld()

    data.Add("apiResponse", o.data("apiResponse"))

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return setResponse()

  End Function

  Public Function apiGetHelloApplication(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey, "HelloApplication")
    o.getHelloApplication()

    data.Add("apiResponse", o.data("apiResponse"))

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return setResponse()

  End Function

  Public Function apiCreateUser(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response
    ' Creates a service test user and, on success, stores the returned details against the current
    ' user.
    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey, "CreateUsers")
    o.createUser()

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    Else
      ' save this down so that we can subsequently call the API to obtain access tokens
      Dim serviceResponse As ASObject = o.data("apiResponse") ' userId/password/vrn
      data.Add("apiResponse", serviceResponse)

      Try
        Dim sql As String
        ' Rows already tied to this user are moved to UserKey 0 before the insert. This leaves the
        ' new row as the one keyed to userKey.
        sql = "UPDATE tHmrcUser" & vbCrLf &
              "SET UserKey = 0" & vbCrLf &
              "WHERE UserKey = " & userKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        ' Each non-blank value is quoted with embedded single quotes doubled, so O'Neil becomes
        ' 'O''Neil'. Blank values become NULL, and only the last column has no trailing comma. The
        ' password is passed through u.Encrypt before it is stored.
        sql = "INSERT INTO tHmrcUser (" & vbCrLf &
            "   UserKey," & vbCrLf &
            "   HmrcUsername," & vbCrLf &
            "   HmrcPassword," & vbCrLf &
            "   FirstName," & vbCrLf &
            "   LastName," & vbCrLf &
            "   FullName," & vbCrLf &
            "   Email," & vbCrLf &
            "   DateOfBirth," & vbCrLf &
            "   Address1," & vbCrLf &
            "   Address2," & vbCrLf &
            "   PostalCode," & vbCrLf &
            "   SaUtr," & vbCrLf &
            "   Nino," & vbCrLf &
            "   MtdItId," & vbCrLf &
            "   EoriNumber," & vbCrLf &
            "   Vrn," & vbCrLf &
            "   VatRegistrationDate" & vbCrLf &
            ")VALUES (" & userKey.ToString & "," &
            IIf(u.OverrideBlank(serviceResponse("userId")).Length > 0, "'" & u.OverrideBlank(serviceResponse("userId")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("password")).Length > 0, "'" & u.OverrideBlank(u.Encrypt(serviceResponse("password"))).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("firstName")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("firstName")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("lastName")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("lastName")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("userFullName")).Length > 0, "'" & u.OverrideBlank(serviceResponse("userFullName")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("emailAddress")).Length > 0, "'" & u.OverrideBlank(serviceResponse("emailAddress")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("dateOfBirth")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("dateOfBirth")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("address")("line1")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("address")("line1")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("address")("line2")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("address")("line2")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("individualDetails")("address")("postcode")).Length > 0, "'" & u.OverrideBlank(serviceResponse("individualDetails")("address")("postcode")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("saUtr")).Length > 0, "'" & u.OverrideBlank(serviceResponse("saUtr")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("nino")).Length > 0, "'" & u.OverrideBlank(serviceResponse("nino")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("mtdItId")).Length > 0, "'" & u.OverrideBlank(serviceResponse("mtdItId")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("eoriNumber")).Length > 0, "'" & u.OverrideBlank(serviceResponse("eoriNumber")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("vrn")).Length > 0, "'" & u.OverrideBlank(serviceResponse("vrn")).Replace("'", "''") & "',", "NULL,") &
            IIf(u.OverrideBlank(serviceResponse("vatRegistrationDate")).Length > 0, "'" & u.OverrideBlank(serviceResponse("vatRegistrationDate")).Replace("'", "''") & "'", "NULL") &
             ")"
        ' Parameters are cleared before each text command so that none from an earlier command are
        ' sent with it.
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

      Catch ex As Exception
        ' A database failure is reported as a row error, yet apiResponse is already in data. If
        ' the UPDATE ran before the failure, it remains in effect.
        appendError(ex.Message, "row")
      End Try

    End If

    Return setResponse()

  End Function
  Public Function apiGetHelloUser(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    apiGetHelloUser()

    Return setResponse()

  End Function
  ''' <summary>
  ''' Runs the user test call and writes its result and any error straight into data, so it returns
  ''' nothing.
  ''' </summary>
  Private Sub apiGetHelloUser()

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey, "HelloUser")
    o.getHelloUser()
    data.Add("apiResponse", o.data("apiResponse"))

    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

  End Sub

  Public Function getFraudHeaderValidation(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim apiResponse As ASObject = Me.getFraudHeaderValidation(companyKey, userKey, parms)
    data.Add("apiResponse", apiResponse)
    Return setResponse()

  End Function
  ''' <summary>
  ''' Also builds fraudPreventionHeaders from criteria("screenVars"). Through the public wrapper,
  ''' parms itself must therefore carry screenVars, as loadModule's cParams does.
  ''' </summary>
  Private Function getFraudHeaderValidation(companyKey As Long, userKey As Long, criteria As ASObject) As ASObject

    Dim o As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(companyKey, userKey)
    o.getFraudHeaderValidation(criteria)
    data("HasAuthToken") = o.HasAuthToken
    data("fraudPreventionHeaders") = o.getFraudPreventionHeaders(criteria("screenVars"))
    Dim serviceResponse As ASObject = o.data("apiResponse")
    If o.errorsExist Then
      appendError("There was a problem contacting the service. Please try again later.", "row")
    End If

    Return serviceResponse

  End Function

End Class
End Namespace
