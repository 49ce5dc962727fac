' Serves a client's remote calls for receipts: it edits a receipt's card details, deletes receipt
' lines or whole receipts, posts, unposts and voids receipts, resends the authorization email, and
' reports whether the receipt is cleared. Each public method first passes through initRequest,
' then reads its inputs from parms. It runs stored procedures on the shared connTx, clearing its
' parameters before each call. Negative procedure return codes become row errors through
' appendError, and results are added to data. Finally setResponse builds the reply, or the
' untouched response is returned when initRequest fails. Post is not gated itself and depends on
' that setup, which receiptPost performs first.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
  Partial Public Class Receipts : Inherits RemoteObjectHandler : Implements GALTEVIO.Framework.IValidation

#Region " CC Receipt "

    Public Function updateCreditCardInfo(request As ASObject) As ASObject
      If initRequest(request) Then
        ' ccData holds the card fields; every parameter below is taken from it, apart from the two
        ' derived values.
        Dim ccData As ASObject = parms.Item("ccData")
        Try

          Dim originalCCNumber As String = u.OverrideBlank(ccData.Item("CCNumber"))
          Dim ccNumber As String = String.Empty
          ' With a card number, the reference becomes its last four characters plus "-AuthCode"
          ' when there is an auth code, e.g. "4111111111111111" with "A12" gives "1111-A12". The
          ' full number is then replaced by its encrypted form, so only that form reaches
          ' @CCNumber. An empty number leaves both values empty.
          If originalCCNumber.Length > 0 Then

            ccNumber = Right(originalCCNumber, 4)
            If u.OverrideBlank(ccData.Item("AuthCode")) <> "" Then
              ccNumber &= "-" & ccData.Item("AuthCode")
            End If
            originalCCNumber = u.Encrypt(originalCCNumber)
          End If

          connTx.RemoveParameters()
          connTx.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(ccData.Item("CheckKey")))
          connTx.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, u.DBValue(ccData.Item("CardHolderName")))
          connTx.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(ccData.Item("Address1")))
          connTx.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(ccData.Item("Address2")))
          connTx.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(ccData.Item("Address3")))
          connTx.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(ccData.Item("City")))
          connTx.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(ccData.Item("State")))
          connTx.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(ccData.Item("PostalCode")))
          connTx.AddParameter("@CustomerContactKey", u.DBValue(ccData.Item("CustomerContactKey")))
          connTx.AddParameter("@Comment", SqlDbType.VarChar, 500, u.DBValue(ccData.Item("Comment")))
          connTx.AddParameter("@CCNumber", SqlDbType.VarChar, 200, u.DBValue(originalCCNumber))
          connTx.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, u.DBValue(ccData.Item("ExpMonth")))
          connTx.AddParameter("@ExpYear", SqlDbType.VarChar, 2, u.DBValue(ccData.Item("ExpYear")))
          connTx.AddParameter("@CVV", SqlDbType.VarChar, 10, u.DBValue(ccData.Item("CVV")))
          connTx.AddParameter("@AuthCode", SqlDbType.VarChar, 100, u.DBValue(ccData.Item("AuthCode")))
          connTx.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, u.DBValue(ccNumber))

          connTx.ExecNonQuery("sptCheckUpdateCC")

          ' Only a -1 return becomes a row error; other negative values produce no error here.
          If connTx.ReturnValue < 0 Then
            If connTx.ReturnValue = -1 Then
              appendError("-1", "row")
            End If
          End If

        Catch ex As Exception
          ' Any exception, including one thrown before the procedure runs, is reported as a row
          ' error and the method still builds its response.
          appendError(ex.Message & " ", "row")
        End Try
        Return setResponse()
      Else
        Return response
      End If
    End Function

#End Region

#Region " Receipt Delete Lines "

    Public Function deleteReceiptLines(request As ASObject) As ASObject
      If initRequest(request) Then
        ' Each element of deleteLines is a line object carrying CheckApplKey; an empty array
        ' yields an empty keyMap.
        Dim keys As System.Array = CType(parms.Item("deleteLines"), System.Array)
        Dim keyMap As New ArrayList()
        If keys.Length > 0 Then
          Dim i As Long
          For i = 0 To keys.Length - 1
            ' Each line is deleted on its own, so a failure on one line does not stop the
            ' remaining deletes.
            Dim val As ASObject = keys(i)
            Dim item As New ASObject
            item.Add("OldKey", u.OverrideBlank(val.Item("CheckApplKey")))
            item.Item("OldKey") = u.OverrideBlank(val.Item("CheckApplKey"))
            ' OldKey keeps the client's raw CheckApplKey and NewKey is the key deleteCheckAppl
            ' returns, so the client can match each reply to its row. For example, "57" maps to
            ' 57, and a blank key maps to 0 and has a -3 error.
            item.Add("NewKey", u.OverrideBlank(deleteCheckAppl(val)))
            keyMap.Add(item)
          Next
        End If
        data.Item("keyMap") = keyMap.ToArray
        Return setResponse()
      Else
        Return response
      End If
    End Function
    ''' <summary>
    ''' Returns the numeric CheckApplKey whether or not the delete succeeds; errors are recorded
    ''' against the key with the "receiptdeletelines" context.
    ''' </summary>
    Private Function deleteCheckAppl(val As ASObject) As Long
      Dim itemKey As Long = u.OverrideBlank(val.Item("CheckApplKey"), 0, "")

      ' A key of 0 is rejected with -3 and no procedure is run.
      If itemKey = 0 Then
        appendError("-3", "row", u.OverrideBlank(val.Item("CheckApplKey"), 0, ""), "receiptdeletelines")
      Else
        connTx.CommandTimeOut = 300
        connTx.RemoveParameters()
        connTx.AddParameter("@CheckApplKey", SqlDbType.Int, 16, itemKey)

        connTx.ExecNonQuery("sptCheckApplDelete")
        ' Return codes are inspected only when the connection recorded no errors; only -1 and -2
        ' are mapped.
        If connTx.ErrorCount = 0 Then
          If connTx.ReturnValue < 0 Then
            Select Case connTx.ReturnValue
              Case -2
                appendError("-2", "row", u.OverrideBlank(val.Item("CheckApplKey"), 0, ""), "receiptdeletelines")
              Case -1
                appendError("-1", "row", u.OverrideBlank(val.Item("CheckApplKey"), 0, ""), "receiptdeletelines")
            End Select
          End If
        End If
      End If
      Return itemKey
    End Function
#End Region

#Region " Delete "

    Public Function deleteData(request As ASObject) As ASObject
      If initRequest(request) Then
        Dim key As Long = u.OverrideBlank(parms.Item("CheckKey"), 0, "")

        ' Access to the tCheck row is verified before anything is deleted; a refusal returns the
        ' access-denied response at once.
        If Not checkAccess("tCheck", key, , True, False) Then Return setResponseAccessDenied()
        Dim receiptData As ASObject = parms.Item("receiptData")
        Dim cName = receiptData.Item("CompanyName")

        Dim yDesc As String = ""

        ' This session is loaded for the current user and used only to log the delete event.
        Dim connCheck As New DBSession()
        connCheck.Load("user", userKey)
        connTx.CommandTimeOut = 300
        connTx.RemoveParameters()
        connTx.AddParameter("@CheckKey", key)
        connTx.ExecNonQuery("sptCheckDelete")
        If connTx.ErrorCount = 0 Then
          If connTx.ReturnValue < 0 Then
            ' Known codes are passed through as they are, and any other negative code is reported
            ' as -999.
            Select Case connTx.ReturnValue
              Case -103
                appendError("-103", "row")
              Case -102
                appendError("-102", "row")
              Case -1
                appendError("-1", "row")
              Case -2
                appendError("-2", "row")
              Case -3
                appendError("-3", "row")
              Case -4
                appendError("-4", "row")
              Case Else
                appendError("-999", "row")
            End Select

          Else
            yDesc = "Receipt was deleted"
            ' The description names the receipt when it has a reference number, e.g. "Receipt
            ' R-100 was deleted"; otherwise it stays generic.
            If u.OverrideBlank(receiptData.Item("ReferenceNumber"), "") <> "" Then yDesc = "Receipt " & receiptData.Item("ReferenceNumber") & " was deleted"

            f.LogEvent(connCheck, "Receipt", key, "Delete", 0, yDesc, u.OverrideBlank(receiptData.Item("ReferenceNumber"), ""), u.OverrideBlank(cName, ""))

          End If
        End If
        Return setResponse()
      Else
        Return response
      End If
    End Function

#End Region

#Region " Posting "

    Public Function receiptPost(request As ASObject) As ASObject
      If initRequest(request) Then
        ' The header is saved first, and its returned key is used for posting.
        Dim ck As Long = updateReceiptHeader(parms.Item("receipt"))
        Dim glcpnyKey As Long = u.OverrideBlank(parms.Item("receipt").Item("GLCompanyKey"), 0, "")
        Dim rn As String = u.OverrideBlank(parms.Item("receipt").Item("ReferenceNumber"))
        Dim cliID As String = u.OverrideBlank(parms.Item("receipt").Item("ClientID"))

        Dim bError As Boolean = False
        ' Posting runs only if the save left no errors; ErrorOnSave tells the client which case
        ' happened.
        If Not errorsExist Then
          Post(ck, glcpnyKey, rn, cliID)
        Else
          bError = True
        End If
        data.Add("ErrorOnSave", bError)
        Return setResponse()
      End If
      Return response
    End Function

    Public Function ResendAuthEmail(request As ASObject) As ASObject

      If initRequest(request) Then
        Dim key As Long = u.OverrideBlank(parms.Item("checkKey"), 0, "")

        Dim rn As String = u.OverrideBlank(parms.Item("receipt").Item("ReferenceNumber"), "")
        Dim cID As String = u.OverrideBlank(parms.Item("receipt").Item("CustomerID"), "")
        Dim email As ASObject = parms.Item("email")
        Dim emailTO As String = u.OverrideBlank(email.Item("To"), "")
        ' The resend flag is added to the request's own parameters because the whole request is
        ' passed on to the email sender.
        request.Item("parameters").add("resend", True)
        Dim receipt As ASObject = parms.Item("receipt")
        ' A reference number starting with "ACH" (e.g. "ACH1002") goes to the ACH emailer; any
        ' other prefix goes to the credit card emailer. Both paths log the same event.
        If Not Left(receipt.Item("ReferenceNumber").ToString, 3) = "ACH" Then
          Dim ccr As New CreditCardReceipt

          ccr.emailCheckAuth(request)
          f.LogEvent(userKey, "Receipt", key, "Email", 0, "Receipt email was resent to " & emailTO, rn, cID)
        Else
          Dim achr As New ACHReceipt

          achr.emailCheckAuth(request)
          f.LogEvent(userKey, "Receipt", key, "Email", 0, "Receipt email was resent to " & emailTO, rn, cID)
        End If
        Return setResponse()
      End If

      Return response
    End Function

    ''' <summary>
    ''' Uses connTx, data, companyKey and userKey, so it must run inside a request that initRequest
    ''' has already set up.
    ''' </summary>
    Public Sub Post(checkKey As Long, glcompanyKey As Long, Optional referenceNumber As String = "", Optional clientID As String = "")
      Dim dFunc As New GALTEVIO.Framework.Functions()
      Dim transKey As Long
      Dim transMemo As String = ""


      Dim prefRow As DataRow = dFunc.GetPreferenceRow(companyKey)
      ' The culture defaults to 1033 when the preference is null and is used to format the closed
      ' date in posting errors.
      Dim posting_errorLanguageCode = u.OverrideNull(prefRow("Culture"), 1033)
      Dim prefClosedDate As String
      ' With multi-company closing switched on and a GL company given, the closed date is taken
      ' from that GL company's row; otherwise the company preference date is used.
      If u.OverrideNull(prefRow("MultiCompanyClosingDate"), 0) = 1 And glcompanyKey > 0 Then
        prefRow = dFunc.GetGLCompanyRow(glcompanyKey)
        prefClosedDate = u.OverrideNull(prefRow("GLCloseDate"), "")
      Else
        prefClosedDate = u.OverrideNull(prefRow("GLClosedDate"), "")
      End If

      Try
        ' Without the gl_postreceipt right nothing is posted and a row error is recorded.
        If hasRight("gl_postreceipt", True) Then
          connTx.RemoveParameters()
          connTx.AddParameter("@CompanyKey", companyKey)
          connTx.AddParameter("@CheckKey", checkKey)
          connTx.AddParameter("@UserKey", userKey)
          connTx.ExecNonQuery("spGLPostCheck")
          If connTx.ReturnValue < 0 Then
            ' The posting error text is built from the return code and the closed date in local
            ' format.
            appendError(dFunc.GetPostingErrorMessage("RECEIPT", connTx.ReturnValue, u.ToLocalDate(prefClosedDate, posting_errorLanguageCode)), "row")
          Else
            dFunc.LogEvent(userKey, "Receipt", checkKey, "Posted", 0, "Receipt " & referenceNumber & " was posted.", referenceNumber, clientID)
            connTx.RemoveParameters()
            ' Reads the debit-side transaction for this receipt; ISNULL makes a glcompanyKey of 0
            ' match rows with no GL company.
            Dim drow As DataRow =
              connTx.ExecuteDataRow(
                CommandType.Text,
                "SELECT * FROM tTransaction (nolock)
                        WHERE PostSide = 'D' AND Entity = 'RECEIPT' AND EntityKey = " & checkKey.ToString &
                         "
                        AND ISNULL(GLCompanyKey, 0) = " & glcompanyKey.ToString)
            ' When no row is found, TransactionKey is 0 and Memo is empty.
            If connTx.Populated Then
              transKey = u.OverrideBlank(drow.Item("TransactionKey"), 0, "")
              transMemo = u.OverrideBlank(drow.Item("Memo"))
            End If
            data.Add("TransactionKey", transKey)
            data.Add("Memo", transMemo)
          End If
        Else
          appendError("You do not have rights to post receipts", "row")
        End If
      Catch ex As Exception
        appendError(ex.Message, "row")
      End Try

    End Sub

#End Region

#Region " Unpost "

    Public Function Unpost(request As ASObject) As ASObject
      If initRequest(request) Then
        If Not hasRight("gl_unpost", True) Then Return setResponseAccessDenied()
        Dim dFunc As New GALTEVIO.Framework.Functions()
        ' CheckKey is read directly here, without the blank handling used elsewhere.
        Dim checkKey As Long = parms.Item("receipt").Item("CheckKey")
        Dim refNum As String = u.OverrideBlank(parms.Item("receipt").Item("ReferenceNumber"))
        Dim cliID As String = u.OverrideBlank(parms.Item("receipt").Item("ClientID"))
        Dim transKey As Long
        Dim glcpnyKey As Long = u.OverrideBlank(parms.Item("receipt").Item("GLCompanyKey"), 0, "")
        Dim prefRow As DataRow = dFunc.GetPreferenceRow(companyKey)
        Dim posting_errorLanguageCode = u.OverrideNull(prefRow("Culture"), 1033)
        Dim prefClosedDate As String
        If u.OverrideNull(prefRow("MultiCompanyClosingDate"), 0) = 1 And glcpnyKey > 0 Then
          prefRow = dFunc.GetGLCompanyRow(glcpnyKey)
          prefClosedDate = u.OverrideNull(prefRow("GLCloseDate"), "")
        Else
          prefClosedDate = u.OverrideNull(prefRow("GLClosedDate"), "")
        End If
        connTx.RemoveParameters()
        ' The transaction lookup runs before spGLUnPostCheck, so TransactionKey is read while the
        ' receipt is still posted.
        Dim drow As DataRow =
            connTx.ExecuteDataRow(
                CommandType.Text,
                "SELECT * FROM tTransaction (nolock)
                        WHERE PostSide = 'D' AND Entity = 'RECEIPT' AND EntityKey = " & checkKey.ToString &
                "
                        AND ISNULL(GLCompanyKey, 0) = " & glcpnyKey.ToString)
        If connTx.Populated Then
          transKey = drow.Item("TransactionKey")
        End If
        data.Add("TransactionKey", transKey)
        connTx.RemoveParameters()
        connTx.AddParameter("@CheckKey", checkKey)
        connTx.AddParameter("@UserKey", userKey)
        connTx.ExecNonQuery("spGLUnPostCheck")
        If connTx.ReturnValue < 0 Then
          ' Only codes -1 to -4 are mapped; other negative codes give no error and no log entry.
          Select Case connTx.ReturnValue
            Case -1
              appendError("-1", "row")
            Case -2
              appendError("-2", "row")
            Case -3
              appendError("-3", "row")
            Case -4
              appendError("-4", "row")
          End Select
        Else
          dFunc.LogEvent(userKey, "Receipt", checkKey, "Unposted", 0, "Receipt " & refNum & " was unposted", refNum, cliID)
        End If
        Return setResponse()
      End If
      Return response
    End Function

#End Region

#Region " Void "

    Public Function Void(request As ASObject) As ASObject
      If initRequest(request) Then
        Dim dFunc As New GALTEVIO.Framework.Functions()
        Dim checkKey As Long = parms.Item("receipt").Item("CheckKey")
        If Not checkAccess("tCheck", checkKey, , True, False) Then Return setResponseAccessDenied()
        Dim refNum As String = parms.Item("receipt").Item("ReferenceNumber")
        Dim cliID As String = parms.Item("receipt").Item("ClientID")
        connTx.RemoveParameters()
        connTx.AddParameter("@CompanyKey", companyKey)
        connTx.AddParameter("@CheckKey", checkKey)
        ' The void is dated today, passed as the short date string of the server's culture.
        connTx.AddParameter("@VoidDate", Today.ToShortDateString)
        connTx.ExecNonQuery("sptCheckVoid")
        ' The raw return value goes back as VoidCheckKey even when it is a negative error code, so
        ' the client must check the sign.
        response.item("data").Item("VoidCheckKey") = connTx.ReturnValue
        If connTx.ReturnValue < 0 Then
          Select Case connTx.ReturnValue
            Case -1
              appendError("-1", "row")
            Case -2
              appendError("-2", "row")
            Case -3
              appendError("-3", "row")
          End Select
        Else
          dFunc.LogEvent(userKey, "Receipt", checkKey, "Voided", 0, "Receipt " & refNum & " was voided", refNum, cliID)
        End If
        Return setResponse()
      End If
      Return response
    End Function
#End Region

#Region " isTransactionCleared "
    Public Function isTransactionCleared(request As ASObject) As ASObject
      If initRequest(request) Then
        Dim key As Long = u.OverrideBlank(parms.Item("receipt").Item("CheckKey"), 0, "")

        connTx.RemoveParameters()
        connTx.AddParameter("@Entity", "RECEIPT")
        connTx.AddParameter("@EntityKey", key)

        connTx.ExecNonQuery(CommandType.StoredProcedure, "sptGLAccountRecIsCleared", True)
        ' IsCleared is the procedure's return value, sent back unchanged.
        data.Add("IsCleared", connTx.ReturnValue)
        Return setResponse()
      End If
      Return response
    End Function
#End Region

  End Class
End Namespace
