' Runs the posting lifecycle of a client invoice (post, unpost, void, write off, and turning an
' advance bill into a credit) for remote requests carried as ASObject. Each public method first
' calls initRequest and returns the existing response if that fails. It then clears and fills
' parameters on the shared oDB and runs one stored procedure, whose ReturnValue decides the
' outcome: negative values become row errors through appendError. Otherwise, when the
' AvalaraEnabled preference is nonzero, the matching AvalaraAvaTax call syncs the tax transaction,
' and post, unpost and void also log an event and call clientInvoiceUpdatedRTN.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
  Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' Action names passed to LogEvent so the event log records which transition happened.
    ''' </summary>
    Private Const ACTION_POSTED As String = "Posted"
    Private Const ACTION_UNPOSTED As String = "Unposted"
    Private Const ACTION_VOIDED As String = "Voided"

#Region "public methods"


#Region "  -- Posting Methods"

    ''' <summary>
    ''' Posts the invoice given by parms InvoiceKey, using the request header for project and GL
    ''' company. The GL close date is looked up only so a posting error can quote it.
    ''' </summary>
    Public Function post(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim [oF] As New GALTEVIO.Framework.Functions

      Dim postedInvRow As DataRow
      ' OverrideBlank turns a blank or missing key into 0, which is then sent to the procedure as
      ' is.
      Dim invKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")
      Dim postingInvoiceNo As String = ""
      Dim clientID As String = ""
      Dim adhocTaxList As ASObject
      Dim header As ASObject = parms("header")
      Dim projectKey As Long = OverrideBlank(header("ProjectKey"), 0, "")
      Dim parentGLCompanyKey As Long = OverrideBlank(header("GLCompanyKey"), 0, "")
      Dim gLCloseDate As String = ""
      ' A nonzero preference means enabled; it is combined with a Boolean in the If further down.
      Dim avalaraEnabled As Long = OverrideBlank([oF].GetPreference(companyKey, "AvalaraEnabled"), 0, "")

      Dim culture As Long
      ' postedInvRow starts as the company preference row and is reused for the GL company row and
      ' later the posted invoice row.
      postedInvRow = [oF].GetPreferenceRow(companyKey)
      ' Culture defaults to 1033 when null and is used only by ToLocalDate to format the close
      ' date in messages.
      culture = OverrideNull(postedInvRow("Culture"), 1033)


      ' With MultiCompanyClosingDate = 1 and a header GL company key above 0, the close date comes
      ' from that GL company's GLCloseDate. Otherwise it comes from the preference row's
      ' GLClosedDate. For example, MultiCompanyClosingDate = 1 with GLCompanyKey = 0 falls back to
      ' the preference date.
      If OverrideNull(postedInvRow("MultiCompanyClosingDate"), 0) = 1 And parentGLCompanyKey > 0 Then
        postedInvRow = [oF].GetGLCompanyRow(parentGLCompanyKey)
        gLCloseDate = OverrideNull(postedInvRow("GLCloseDate"), "")
      Else
        gLCloseDate = OverrideNull(postedInvRow("GLClosedDate"), "")
      End If

      ' Any exception from the database or tax calls is caught and its message becomes a row
      ' error.
      Try
        ' Parameters left on the shared oDB by earlier calls must be cleared before each
        ' procedure.
        oDB.RemoveParameters()
        oDB.AddParameter("@CompanyKey", companyKey)
        oDB.AddParameter("@InvoiceKey", invKey)
        oDB.AddParameter("@UserKey", userKey)
        oDB.ExecNonQuery("spGLPostInvoice")

        ' GetPostingErrorMessage turns the negative code, the "INVOICE" type and the localized
        ' close date into the message.
        If oDB.ReturnValue < 0 Then
          appendError([oF].GetPostingErrorMessage("INVOICE", oDB.ReturnValue, ToLocalDate(gLCloseDate, culture)), "row")
        Else
          oDB.RemoveParameters()
          oDB.AddParameter("@InvoiceKey", invKey)
          ' The invoice is read back after posting so the log gets the stored number and client ID
          ' rather than request values.
          postedInvRow = oDB.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

          If Not IsNothing(postedInvRow) Then
            postingInvoiceNo = OverrideNull(postedInvRow("InvoiceNumber"), "")
            clientID = OverrideNull(postedInvRow("ClientID"), "")
          End If

          ' Tax is committed only when the feature is on and the invoice's AdvanceBill is blank or
          ' 0. The commit is built from the request header.
          If avalaraEnabled And OverrideBlank(postedInvRow("AdvanceBill"), 0, "") = 0 Then
            Dim avaTaxInvoice As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(header("GLCompanyKey"), 0, ""), False)
            Dim avaResponse As New AvaTaxResponse
            ' The response is not inspected. An exception here goes to the Catch and skips the log
            ' and update message.
            avaResponse = avaTaxInvoice.commitTransaction(header)
          End If

          ' LOG POSTED EVENT
          [oF].LogEvent(userKey, "Client Invoice", invKey, ACTION_POSTED, projectKey, "Invoice  " & postingInvoiceNo & " was posted", postingInvoiceNo, clientID)

          ' SEND MESSAGE UPDATE
          clientInvoiceUpdatedRTN(invKey)

        End If
      Catch ex As Exception
        ' A caught exception becomes a row error, so the log and update message are skipped.
        appendError(ex.Message, "row")
      End Try

      ' setResponse returns the response together with any errors appended above.
      Return setResponse()
    End Function

    ''' <summary>
    ''' Reverses a posting. The invoice number, client ID, GL company and project all come from the
    ''' request header, and no Try block surrounds the calls.
    ''' </summary>
    Public Function unpost(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim [oF] As New GALTEVIO.Framework.Functions

      Dim postedInvRow As DataRow
      Dim invKey As Long
      Dim adhocTaxList As ASObject
      Dim invoice As ASObject
      Dim invoiceNo As String
      Dim clientID As String
      Dim parentGLCompanyKey As Long
      Dim projectKey As Long
      Dim gLCloseDate As String

      Dim culture As Long
      invKey = OverrideBlank(parms("InvoiceKey"))
      invoice = parms("header")
      invoiceNo = OverrideBlank(invoice("InvoiceNumber"), "")
      clientID = OverrideBlank(invoice("ClientID"), "")
      parentGLCompanyKey = OverrideBlank(invoice("GLCompanyKey"), 0, "")
      projectKey = OverrideBlank(invoice("ProjectKey"), 0, "")
      Dim avalaraEnabled As Long = OverrideBlank([oF].GetPreference(companyKey, "AvalaraEnabled"), 0, "")

      postedInvRow = [oF].GetPreferenceRow(companyKey)
      culture = OverrideNull(postedInvRow("Culture"), 1033)

      ' Same close-date selection as post; the date is used only in the -2 message.
      If OverrideNull(postedInvRow("MultiCompanyClosingDate"), 0) = 1 And parentGLCompanyKey > 0 Then
        postedInvRow = [oF].GetGLCompanyRow(parentGLCompanyKey)
        gLCloseDate = OverrideNull(postedInvRow("GLCloseDate"), "")
      Else
        gLCloseDate = OverrideNull(postedInvRow("GLClosedDate"), "")
      End If

      oDB.RemoveParameters()
      oDB.AddParameter("@InvoiceKey", invKey)
      oDB.AddParameter("@UserKey", userKey)
      oDB.ExecNonQuery("spGLUnPostInvoice")
      If oDB.ReturnValue < 0 Then
        ' Known codes map to fixed messages. For example, -5 gives the applied payments message,
        ' and any other negative code is appended to a generic message.
        Select Case oDB.ReturnValue
          Case -2
            appendError("You can not unpost an invoice prior to the GL Close Date of " & ToLocalDate(gLCloseDate, culture), "row")
          Case -3 : appendError("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted", "row")
          Case -4 : appendError("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted", "row")
          Case -5 : appendError("This invoice has applied payments and can not be unposted", "row")
          Case Else : appendError("There was an error unposting the transaction " & oDB.ReturnValue, "row")
        End Select
      Else

        ' Unlike post, the uncommit runs for any invoice when the feature is on, with no
        ' advance-bill check.
        If avalaraEnabled Then
          Dim avaTaxInvoice As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(invoice("GLCompanyKey"), 0, ""), False)
          Dim avaResponse As New AvaTaxResponse
          avaResponse = avaTaxInvoice.uncommitTransaction(invoice)
        End If

        ' LOG UNPOSTED EVENT
        [oF].LogEvent(userKey, "Client Invoice", invKey, ACTION_UNPOSTED, projectKey, "Invoice " & invoiceNo & " was unposted", invoiceNo, clientID)

        ' SEND MESSAGE UPDATE
        clientInvoiceUpdatedRTN(invKey)

      End If
      Return setResponse()
    End Function

    ''' <summary>
    ''' Voids the invoice described by parms("invoice"). Its key, number and client ID are read
    ''' directly, without defaults.
    ''' </summary>
    Public Function void(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response
      Dim [oF] As New GALTEVIO.Framework.Functions

      Dim invKey As Long
      Dim invNo As String
      Dim clientID As String

      invKey = parms("invoice")("InvoiceKey")
      invNo = parms("invoice")("InvoiceNumber")
      clientID = parms("invoice")("ClientID")
      Dim avalaraEnabled As Long = OverrideBlank([oF].GetPreference(companyKey, "AvalaraEnabled"), 0, "")
      ' Picks the tax action later: True refunds the tax transaction, False (the default) voids
      ' it.
      Dim avalaraLocked As Boolean = OverrideBlank(parms("avalaraLocked"), False, "")

      Try

        oDB.RemoveParameters()
        oDB.AddParameter("@CompanyKey", companyKey)
        oDB.AddParameter("@InvoiceKey", invKey)
        ' The void date is today's server date as a short date string.
        oDB.AddParameter("@VoidDate", Today.ToShortDateString)
        oDB.AddParameter("@CreatedByKey", userKey)
        oDB.ExecNonQuery("sptInvoiceVoid")
        ' The raw return value reaches the client as VoidInvoiceKey even when it is a negative
        ' code.
        response("data")("VoidInvoiceKey") = oDB.ReturnValue

        If oDB.ReturnValue < 0 Then
          ' Codes -1 to -7 are passed back as their own text, and any other negative code becomes
          ' "-8". For example, -9 is sent as "-8".
          Select Case oDB.ReturnValue
            Case -7 : appendError("-7", "row")
            Case -6 : appendError("-6", "row")
            Case -5 : appendError("-5", "row")
            Case -4 : appendError("-4", "row")
            Case -3 : appendError("-3", "row")
            Case -2 : appendError("-2", "row")
            Case -1 : appendError("-1", "row")
            Case Else : appendError("-8", "row")
          End Select
        Else

          ' After the tax action, the event is logged through the overload that also takes
          ' companyKey, with project 0.
          If avalaraEnabled Then
            If avalaraLocked = True Then
              Dim avaTaxInvoice As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(parms("invoice")("GLCompanyKey"), 0, ""), False)
              Dim avaResponse As New AvaTaxResponse
              avaResponse = avaTaxInvoice.refundTransaction(parms("invoice"))
            Else
              Dim avaTaxInvoice As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(parms("invoice")("GLCompanyKey"), 0, ""), False)
              Dim avaResponse As New AvaTaxResponse
              avaResponse = avaTaxInvoice.voidTransaction(parms("invoice"))
            End If

          End If

          ' LOG VOIDED EVENT
          [oF].LogEvent(companyKey, userKey, "Client Invoice", invKey, ACTION_VOIDED, 0, "Invoice " & invNo & " was voided", invNo, clientID)

          ' SEND MESSAGE UPDATE
          clientInvoiceUpdatedRTN(invKey)

        End If
      Catch ex As Exception
        appendError(ex.Message, "row")
      End Try

      Return setResponse()
    End Function

    ''' <summary>
    ''' Writes off the invoice, or reverses the write-off when DoWriteOff is not 1; the default is
    ''' 1.
    ''' </summary>
    Public Function writeOff(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim invoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")
      Dim doWriteOff As Short = OverrideBlank(parms("DoWriteOff"), 1, "")
      Dim avalaraEnabled As Long = OverrideBlank([oF].GetPreference(companyKey, "AvalaraEnabled"), 0, "")

      ' The invoice row is fetched before sptInvoiceWriteOff runs, so the tax void uses its
      ' earlier values.
      Dim invoiceRow As ASObject = getASObjectFromDataRow([oF].GetInvoiceRow(invoiceKey))

      oDB.RemoveParameters()
      oDB.AddParameter("@InvoiceKey", invoiceKey)
      oDB.AddParameter("@DoWriteOff", doWriteOff)
      oDB.ExecNonQuery("sptInvoiceWriteOff")
      ' A -1 means "-1" when writing off and "-10" when reversing. Codes -2 to -4 pass through,
      ' and any other value adds no error.
      Select Case oDB.ReturnValue
        Case -1
          If doWriteOff = 1 Then
            appendError("-1", "row")
          Else
            appendError("-10", "row")
          End If
        Case -2
          appendError("-2", "row")
        Case -3
          appendError("-3", "row")
        Case -4
          appendError("-4", "row")
        Case Else
      End Select

      ' Only a positive return value triggers the tax void; 0 and negative values skip it.
      If avalaraEnabled And oDB.ReturnValue > 0 Then
        Dim avaTaxInvoice As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(invoiceRow("GLCompanyKey"), 0, ""), False)
        Dim avaResponse As New AvaTaxResponse
        avaResponse = avaTaxInvoice.voidTransaction(invoiceRow)
      End If


      ' The return value is sent back as NewInvoiceKey whatever its sign.
      data.Add("NewInvoiceKey", oDB.ReturnValue)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Creates a credit from the advance bill in parms InvoiceKey and returns the new keys. The
    ''' apply list and tax rows are loaded whether or not the insert succeeded.
    ''' </summary>
    Public Function advbillCreateCredit(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim advBillKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")
      Dim creditKey As Long
      Dim newInvoiceKey As Long

      Dim applyDA As DataTable, taxDA As DataTable
      Dim sSQL As String

      oDB.RemoveParameters()
      oDB.AddParameter("@AdvBillInvoiceKey", advBillKey)
      ' Output parameters that carry the new keys back from the procedure.
      oDB.AddParameter("@oCreditInvoiceKey", SqlDbType.Int, ParameterDirection.Output)
      oDB.AddParameter("@oNewInvoiceKey", SqlDbType.Int, ParameterDirection.Output)
      oDB.ExecNonQuery("sptInvoiceCreditInsertFromAdvanceBill")

      If oDB.ReturnValue < 0 Then
        Select Case oDB.ReturnValue
          Case -7 : appendError("-7", "row")
          Case -6 : appendError("-6", "row")
          Case -5 : appendError("-5", "row")
          Case -4 : appendError("-4", "row")
          Case -3 : appendError("-3", "row")
          Case -2 : appendError("-2", "row")
          Case -1 : appendError("-1", "row")
          ' Any negative code below -7 is reported as "-8".
          Case Else : appendError("-8", "row")
        End Select
      Else
        ' A null output value becomes 0. On error neither line runs, so both keys stay at their
        ' Long default of 0.
        creditKey = OverrideNull(oDB.GetParameterValue("@oCreditInvoiceKey"), 0)
        newInvoiceKey = OverrideNull(oDB.GetParameterValue("@oNewInvoiceKey"), 0)
      End If

      data.Add("CreditInvoiceKey", creditKey)
      data.Add("NewInvoiceKey", newInvoiceKey)

      ' Add Advance Billing Apply List
      oDB.RemoveParameters()
      oDB.AddParameter("@InvoiceKey", advBillKey)
      ' Both flags are 1, limiting the list to applied advance-billing rows.
      oDB.AddParameter("@AdvanceBill", SqlDbType.Int, 1)
      oDB.AddParameter("@AppliedOnly", SqlDbType.Int, 1)
      applyDA = oDB.ExecuteDataTable(CommandType.StoredProcedure, "sptInvoiceAdvanceBillGetApplyList")


      oDB.RemoveParameters()
      ' advBillKey is a Long, so only its digits are joined into the SQL text. The nolock hint
      ' reads without taking shared locks.
      sSQL = "select * " & "from   tInvoiceAdvanceBillTax (nolock) " & "where  AdvBillInvoiceKey = " & advBillKey
      taxDA = oDB.ExecuteDataTable(CommandType.Text, sSQL)

      ' return data
      data.Add("advbills", applyDA)
      ' The data table's rows go back under the advbilltaxes key.
      data.Add("advbilltaxes", taxDA)


      ' This method records the end time and returns response directly instead of calling
      ' setResponse.
      setEndTime()
      Return response
    End Function

#End Region

#End Region


  End Class

End Namespace
