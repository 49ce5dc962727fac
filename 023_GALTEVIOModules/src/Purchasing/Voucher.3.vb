' Handles the database side of vendor invoices: posting and unposting them to the general ledger,
' saving the invoice header, and creating temporary work tables. The public post and unpost entry
' points take a remoting request, read the voucher key and header fields from parms once
' initRequest succeeds, and return the errors collected through appendError via setResponse. Each
' database step clears the shared parameter list on d before adding its own parameters, then runs
' a stored procedure whose return value is either a success result or a negative error code.
' Posting and unposting take the GL closing date shown in their error messages from the selected
' GL company or from the user's session.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Purchasing
Imports GALTEVIO.Framework
Imports System.Web.HttpContext
Imports ABCUpload6
Imports System.Linq
Imports System.Web.Util


Namespace Purchasing

Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Creates three temp tables on the connection held by d: #KeyMap with old and new keys per
    ''' entity, #labor with time keys, cost rates and actions, and #tax with per-line tax keys and
    ''' amounts. Each step stops at the first failure, appends its own message and returns False, so
    ''' after a False result the later tables do not exist.
    ''' </summary>
    Private Function updateDataCreateTables() As Boolean
        ' Clears parameters left by an earlier call so the plain CREATE statements run without
        ' stray parameters.
        d.RemoveParameters()
        Dim s As String = "create table #KeyMap ( "
        s += "Entity VARCHAR(50) null"
        s += ", OldKey int null"
        s += ", NewKey int null)"

        ' Temp tables whose names begin with # last only as long as the database session, so later
        ' statements can see them only while d keeps the same connection open.
        Try
            d.ExecNonQuery(CommandType.Text, s)
        Catch ex As Exception
            appendError("The invoice could not be updated, #KeyMap table creation failed")
            Return False
        End Try

        s = "create table #labor ( "
        s += "TimeKey uniqueidentifier null"
        s += ", CostRate money null "
        s += ", Action varchar(50) null "
        s += ", UpdateFlag int null "
        s += ")"

        Try
            d.ExecNonQuery(CommandType.Text, s)
        Catch ex As Exception
            appendError("The invoice could not be updated, #labor table creation failed")
            Return False
        End Try

        s = "create table #tax ("
        s += "Entity VARCHAR(50) null"                      'type of lines item
        s += ", OldKey int null "                           'key of line items
        s += ", NewKey int null "
        s += ", SalesTaxKey int null "
        s += ", SalesTaxAmount money null"                  'Line item amount to which the tax is applied 
        s += ", Action varchar(50) null "
        s += ", UpdateFlag int null "
        s += ")"

        Try
            d.ExecNonQuery(CommandType.Text, s)
        Catch ex As Exception
            appendError("The vendor invoice could not be updated, #tax table creation failed")
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' When initRequest fails, its prepared response is returned unchanged. Otherwise blank keys
    ''' default to 0, the private overload does the work, and any errors reach the caller through
    ''' setResponse.
    ''' </summary>
    Public Function post(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim key As Long = OverrideBlank(parms("VoucherKey"), 0)
        Dim invoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
        Dim vendorID As String = OverrideBlank(parms("header")("VendorID"))
        Dim glCompanyKey As Long = OverrideBlank(parms("header")("GLCompanyKey"), 0)
        post(key, invoiceNumber, glCompanyKey, vendorID)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Posts one voucher through spGLPostVoucher. The closing date is looked up first only so that
    ''' a failed post can name it. A negative return value becomes a message from
    ''' GetPostingErrorMessage, while zero or above logs a Posted event. Exceptions are caught and
    ''' their message appended, so callers learn of failure only through the error list.
    ''' </summary>
    Private Sub post(ByVal voucherKey As Long, ByVal invoiceNumber As String, ByVal glCompanyKey As Long, _
           Optional ByVal vendorID As String = "")

        Dim s As DBSession = New DBSession()

        s.Load("user", userKey)
        Dim closeDate As String
        ' The per-company closing date applies only when the session flag is 1 and a GL company
        ' was given. For example, glCompanyKey 0 falls back to the session-wide date even with the
        ' flag on. A null GLCloseDate becomes an empty string.
        If s.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
            Dim glCompanyRow As DataRow = f.GetGLCompanyRow(glCompanyKey)
            closeDate = OverrideNull(glCompanyRow("GLCloseDate"), "")
        Else
            closeDate = s.Session("GL_GLClosedDate")
        End If

        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@VoucherKey", voucherKey)
            d.ExecNonQuery("spGLPostVoucher")
            If d.ReturnValue < 0 Then
                appendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, ToLocalDate(closeDate, s.Culture)))
            Else
                f.LogEvent(s, "Vendor Invoice", voucherKey, "Posted", 0, "Vendor Invoice " + invoiceNumber + " was posted", invoiceNumber, vendorID)
            End If
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unposts in two stages. spGLValidateUnpostVoucher first returns posted payments that were
    ''' applied to a credit card charge, and any returned row stops the unpost. Only when no rows
    ''' come back does spGLUnPostVoucher run. This method declares its own local f, which hides the
    ''' f used by post.
    ''' </summary>
    Public Function unpost(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim s As DBSession = New DBSession()
        Dim f As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions()
        Dim glCompanyRow As DataRow
        s.Load("user", userKey)

        Dim key As Long = OverrideBlank(parms("VoucherKey"), 0)
        Dim invoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
        Dim vendorID As String = OverrideBlank(parms("header")("VendorID"))
        Dim glCompanyKey As Long = OverrideBlank(parms("header")("GLCompanyKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, key)

        Dim closeDate As String
        Dim dv As DataView = d.ExecuteDataView("spGLValidateUnpostVoucher")
        If Not dv Is Nothing Then
            If dv.Count > 0 Then
                ' Check numbers are joined with <br> tags, so the message is meant for HTML
                ' display. For example, rows 1001 and 1002 give the heading, then <br>1001,
                ' <br>1002, then the closing instruction.
                Dim msg As String = "The following payments applied to a credit card charge are posted: "
                For Each r As DataRowView In dv
                    msg += "<br>" + OverrideNull(r("CheckNumber"), "")
                Next

                msg += "<br>They must first be unposted before unposting the vendor invoice"
                appendError(msg)
                Return setResponse()
            End If
        End If

        ' Uses the same closing-date rule as post; the date is needed for the -3 message.
        If s.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
            glCompanyRow = f.GetGLCompanyRow(glCompanyKey)
            closeDate = OverrideNull(glCompanyRow("GLCloseDate"), "")
        Else
            closeDate = s.Session("GL_GLClosedDate")
        End If

        ' Clears the validation call's parameters before the unpost call.
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", key)
        d.AddParameter("@UserKey", userKey)
        d.ExecNonQuery("spGLUnPostVoucher")
        If d.ReturnValue < 0 Then
            ' Per the messages below, -4 means a GL transaction has been cleared and -3 means the
            ' invoice falls before the GL closing date.
            Select Case d.ReturnValue
                Case -4
                    appendError("This vendor invoice can not be unposted because a GL transaction has been cleared")
                Case -3
                    appendError("This vendor invoice can not be unposted prior to the GL closing date of " + ToLocalDate(closeDate, s.Culture))
            End Select
        Else
            f.LogEvent(s, "Vendor Invoice", key, "Unposted", 0, "Vendor Invoice " + invoiceNumber + " was unposted", invoiceNumber, vendorID)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts or updates the voucher header through sptVoucherUpdate and returns the procedure's
    ''' result: the saved key when positive, the negative error code otherwise, or -9999 when an
    ''' exception is thrown. A VoucherKey of 0 creates a new record, which also decides whether the
    ''' log entry says Inserted or Updated.
    ''' </summary>
    Private Function updateVoucherHeader(val As ASObject) As Long
        Dim s As DBSession = New DBSession()
        Dim newKey As Long = -9999
        Dim key As Long = OverrideBlank(val("VoucherKey"), 0)
        Dim msg As String = ""
        Dim fun As String = ""
        Dim act As Integer = 0
        Dim actions As Hashtable = New Hashtable()

        s.Load("user", userKey)

        Try
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, 16, key)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@CreatedByKey", userKey)
            
            d.AddParameter("@VendorKey", SqlDbType.Int, 16, OverrideBlank(val("VendorKey"), 0))
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, DBDateValue(val("InvoiceDate"), True))
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBDateValue(val("PostingDate"), True))
            d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, DBValue(OverrideBlank(val("InvoiceNumber"))))
            d.AddParameter("@DateReceived", SqlDbType.SmallDateTime, 16, DBValue(val("DateReceived")))
            d.AddParameterDec("@TermsPercent", DBValue(OverrideBlank(val("TermsPercent"), 0D, "", 2)))
            d.AddParameter("@TermsDays", SqlDbType.Int, 16, DBValue(OverrideBlank(val("TermsDays"), 0, "")))
            d.AddParameter("@TermsNet", SqlDbType.Int, 16, DBValue(OverrideBlank(val("TermsNet"), 0, "")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBDateValue(val("DueDate"), True))
            d.AddParameter("@Description", SqlDbType.Text, OverrideBlank(val("Description"), "").Length, DBValue(OverrideBlank(val("Description"), "")))
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("ApprovedByKey"), 0, ""), 0))
            d.AddParameter("@APAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("APAccountKey"), 0, ""), 0))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("ClassKey"), 0, ""), 0))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("ProjectKey"), 0, ""), 0))
            d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(val("Downloaded"), 0, "")))
            d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("SalesTaxKey"), 0, "")))
            d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(OverrideBlank(val("SalesTax2Key"), 0, "")))
            ' Both tax amounts are sent as 0 and RecalcTaxes as 0. The entered tax and total
            ' control figures are passed separately further down.
            d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 0)
            d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 0)
            d.AddParameter("@GLCompanyKey", DBValue(OverrideBlank(val("GLCompanyKey"), 0, ""), 0))
            d.AddParameter("@OfficeKey", DBValue(OverrideBlank(val("OfficeKey"), 0, ""), 0))
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(val("OpeningTransaction"), 0, ""))
            d.AddParameter("@VoucherType", SqlDbType.SmallInt, OverrideBlank(val("VoucherType"), 0, ""))
            d.AddParameter("@RecalcTaxes", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(val("CurrencyID"), "")))
            ' Exchange rates default to 1 when left blank.
            d.AddParameter("@ExchangeRate", System.Data.SqlDbType.Decimal, 16, OverrideBlank(val("ExchangeRate"), 1, "", 6), 24, 7)
            d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(val("PCurrencyID"), "")))
            d.AddParameter("@PExchangeRate", System.Data.SqlDbType.Decimal, 16, OverrideBlank(val("PExchangeRate"), 1, "", 6), 24, 7)

            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyMediaKey", DBValue(OverrideBlank(val("CompanyMediaKey"), 0, ""), 0))
            d.AddParameter("@SalesTax1AmountControl", SqlDbType.Money, OverrideBlank(val("SalesTax1AmountControl"), 0D, "", 2))
            d.AddParameter("@SalesTax2AmountControl", SqlDbType.Money, OverrideBlank(val("SalesTax2AmountControl"), 0D, "", 2))
            d.AddParameter("@VoucherTotalNoTaxesControl", SqlDbType.Money, OverrideBlank(val("VoucherTotalNoTaxesControl"), 0D, "", 2))

            d.ExecNonQuery("sptVoucherUpdate")

            newKey = d.ReturnValue
            ' Zero counts as a failure too; it falls into Case Else and is reported as error 0.
            If newKey <= 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("This invoice number already exists for this vendor")
                    Case -2
                        appendError("The Project Status on the selected project does not allow Expenses to be added")
                    Case -3
                        appendError("This invoice has been posted")
                    Case -4
                        appendError("Projects on lines belong to a different Company.")
                    Case -5
                        appendError("Invalid vendor")
                    Case -6
                        appendError("The AP account and the invoice must have the same currency")
                    Case Else
                        appendError("Error saving the vendor invoice: error " & newKey)
                End Select
            Else
                ' Entries 1 and 2 are the capitalised action names for the event log, and entries
                ' 3 and 4 are the lowercase words for the message, reached through act + 2. For
                ' example, key 0 gives act 2, so the logged action is Inserted and the message
                ' ends with "was inserted".
                actions.Add(1, "Updated")
                actions.Add(2, "Inserted")
                actions.Add(3, "updated")
                actions.Add(4, "inserted")
                act = 1
                If key = 0 Then
                    act = 2
                End If
                msg = "Vendor Invoice was " & actions(act + 2)

                ' The invoice number appears in the message only when one was entered.
                If OverrideBlank(val("InvoiceNumber"), "") <> "" Then
                    msg = "Vendor Invoice " & val("InvoiceNumber") & " was " & actions(act + 2)
                End If

                f.LogEvent(s, "Vendor Invoice", newKey, actions(act), 0, msg, OverrideBlank(val("InvoiceNumber")), OverrideBlank(val("VendorID"), ""))

            End If

        Catch ex As Exception
            appendError("Error saving the vendor invoice: " + ex.Message)
            ' Resets the result so that an exception raised after the procedure has run still
            ' returns the -9999 sentinel rather than a key.
            newKey = -9999
        End Try

        Return newKey
    End Function


End Class

End Namespace
