' Serves client-invoice requests for advance billings, invoice application, deletion and GL
' posting. Each public entry point calls initRequest first and reads its inputs from parms. It
' then drives stored procedures through the shared db helper, clearing the parameters before every
' call. Results go into data, and failures go through appendError before response or setResponse
' is returned. The advance-bill tax edit stages rows in connection-scoped temp tables before one
' procedure reads them, so the connection is kept open for the whole sequence. Delete and post
' write an event log entry only when the procedure reports success.
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace Billing
Partial Public Class ClientInvoice
	Inherits TransactionEntryBase
	Implements IValidation

  ''' <summary>
  ''' Action names passed to LogEvent by deleteClientInvoice and post.
  ''' </summary>
  Private Const ACTION_DELETED As String = "Deleted"
  Private Const ACTION_POSTED As String = "Posted"

#Region " <Advance Bill Functions> "
	''' <summary>
	''' Recomputes advance-bill tax rows from the client's unsaved edits. It copies the invoice
	''' taxes, the advance bill links and the advance-bill taxes into temp tables, then returns the
	''' procedure's result as advbilltaxes. Any failure while staging appends a row error and
	''' returns at once.
	''' </summary>
	Public Function advbillBeforeEditTaxes(ByVal request As ASObject) As ASObject

		' invoicetaxes, advbills, advbilltaxes and invoiceKey are class members, so they keep
		' these request values after the method returns.
		If Not initRequest(request) Then return response
    invoicetaxes = parms("invoicetaxes")
    advbills = parms("advbills")
    advbilltaxes = parms("advbilltaxes")
    invoiceKey = u.OverrideBlank(parms("InvoiceKey"),0,"")
    Dim advancebill As integer = u.OverrideBlank(parms("AdvanceBill"),0,"")
    Dim totalnontaxamount As double = u.OverrideBlank(parms("TotalNonTaxAmount"),0,"",2)
    Dim curinvkey As long = u.OverrideBlank(parms("CurInvoiceKey"),0,"")
    Dim curadvbillinvkey As long = u.OverrideBlank(parms("CurAdvBillInvoiceKey"),0,"")

    'create temp tables
    Dim sql As String

    ' SQL Server #tables last only for the session that created them, so auto-close is turned off
    ' until the final procedure has run. Every exit path below sets it back to True.
    db.AutoCloseConnection = False
    db.RemoveParameters
    sql = "CREATE TABLE #tInvoiceTax (InvoiceKey int null, SalesTaxKey int null, SalesTaxAmount money null)"
    Try
      db.ExecNonQuery(CommandType.Text, sql, True)
    Catch ex As Exception
      appendError("The advance billings could not be updated, #tInvoiceTax creation failed", "row")
      db.AutoCloseConnection = True
      setEndTime()
      return response
    End Try

    sql = "CREATE TABLE #tInvoiceAdvanceBill (InvoiceKey int null, AdvBillInvoiceKey int null "
    sql += ", Amount money null, IsNew int null)"
    Try
      db.ExecNonQuery(CommandType.Text, sql, True)
    Catch ex As Exception
      appendError("The advance billings could not be updated, #tInvoiceAdvanceBill creation failed", "row")
      db.AutoCloseConnection = True
      setEndTime()
      return response
    End Try

    sql = "CREATE TABLE #tInvoiceAdvanceBillTax (InvoiceKey int null, AdvBillInvoiceKey int null, SalesTaxKey int null "
    sql += ", Amount money null, IsNew int null)"
    Try
      db.ExecNonQuery(CommandType.Text, sql, True)
    Catch ex As Exception
      appendError("The advance billings could not be updated, #tInvoiceAdvanceBillTax creation failed", "row")
      db.AutoCloseConnection = True
      setEndTime()
      return response
    End Try

    ' One #tInvoiceTax row per client tax record, all stamped with the current invoiceKey. A blank
    ' SalesTaxKey or amount is replaced with 0.
    For Each taxrec As Object In invoicetaxes
      sql = "insert #tInvoiceTax (InvoiceKey, SalesTaxKey, SalesTaxAmount)"
      sql += " values (@InvoiceKey, @SalesTaxKey, @SalesTaxAmount)"

      db.RemoveParameters
      db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
      db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(taxrec("SalesTaxKey"),0,""))
      db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(taxrec("SalesTaxAmount"),0,"",2))
      Try
        db.ExecNonQuery(CommandType.Text, sql, True)
      Catch ex As Exception
        appendError("The advance billings could not be updated, error inserting tax into #tInvoiceTax", "row")
        db.AutoCloseConnection = True
        setEndTime()
        return response
      End Try
    Next

    For Each advrec As Object In advbills      
      sql = "insert #tInvoiceAdvanceBill (InvoiceKey, AdvBillInvoiceKey, Amount, IsNew)"
      sql += " values (@InvoiceKey, @AdvBillInvoiceKey, @Amount"

      ' IsNew is always staged as 0 for these rows.
      sql += " , 0 "

      sql += " )"

      db.RemoveParameters
      ' The key direction depends on which side of the link is being edited. Editing advance bill
      ' 500 with rows for invoices 701 and 702 stages (701,500) and (702,500). Editing regular
      ' invoice 701 with a row for advance bill 500 stages (701,500).
      if advancebill = 1 then
        db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(advrec("InvoiceKey"),0,""))
        db.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, invoiceKey)
      else
        db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey)
        db.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(advrec("InvoiceKey"),0,""))
      end if
      db.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(advrec("Amount"),0,"",2))
      Try
        db.ExecNonQuery(CommandType.Text, sql, True)
      Catch ex As Exception
        appendError("The advance billings could not be updated, error inserting tax into #tInvoiceAdvanceBill", "row")
        db.AutoCloseConnection = True
        setEndTime()
        return response
      End Try
    Next

    ' Advance-bill tax rows already carry both keys, so they are copied as given, with IsNew fixed
    ' at 0.
    For Each advtaxrec As Object In advbilltaxes

      sql = "insert #tInvoiceAdvanceBillTax (InvoiceKey, AdvBillInvoiceKey, Amount, SalesTaxKey, IsNew)"
      sql += " values (@InvoiceKey, @AdvBillInvoiceKey, @Amount, @SalesTaxKey"

      sql += " ,0 "

      sql += " )"

      db.RemoveParameters
      db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(advtaxrec("InvoiceKey"),0,""))
      db.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(advtaxrec("AdvBillInvoiceKey"),0,""))
      db.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(advtaxrec("Amount"),0,"",2))
      db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(advtaxrec("SalesTaxKey"),0,""))
      Try
        db.ExecNonQuery(CommandType.Text, sql, True)
      Catch ex As Exception
        appendError("The advance billings could not be updated, error inserting tax into #tInvoiceAdvanceBillTax", "row")
        db.AutoCloseConnection = True
        setEndTime()
        return response
      End Try
    Next

    ' This runs on the same open connection, so the temp tables filled above are visible to the
    ' procedure. The current-invoice keys, the advance-bill flag and the non-tax total are passed
    ' alongside them.
    db.RemoveParameters
    db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, curinvkey)
    db.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, curadvbillinvkey)
    db.AddParameter("@IsAdvanceBill", SqlDbType.SmallInt, 16, advancebill)
    db.AddParameter("@TotalNonTaxAmount", totalnontaxamount)
    Dim dt As DataTable
    Try
      dt = db.ExecuteDataTable("sptInvoiceAdvanceBillTaxGetListTemp")
    Catch ex As Exception
      ' An exception here is reported, but the method still continues to add dt and restore
      ' auto-close.
      appendError(ex.Message)
    End Try

    data.Add("advbilltaxes", dt)

    db.AutoCloseConnection = True
    setEndTime()
    return response

	End Function

  ''' <summary>
  ''' Creates a credit invoice against the advance bill given in InvoiceKey. It then returns the new
  ''' keys together with the refreshed applied lines and tax rows for that advance bill.
  ''' </summary>
  public Function advbillCreateCredit(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then return response

    invoiceKey = u.OverrideBlank(parms("InvoiceKey"),0,"")
    Dim creditkey As Long
    Dim newadvbillkey As Long
    db.RemoveParameters
    db.AddParameter("@AdvBillInvoiceKey", invoiceKey)
    db.AddParameter("@oCreditInvoiceKey", SqlDbType.Int, ParameterDirection.output)
    db.AddParameter("@oNewInvoiceKey", SqlDbType.Int, ParameterDirection.output)    
    db.ExecNonQuery("sptInvoiceCreditInsertFromAdvanceBill")
    ' Each negative return code maps to one specific message. Any code below -7 falls to the
    ' generic credit error.
    If db.ReturnValue < 0 then
      select case db.ReturnValue
      case -1
        appendError("The invoice is already posted")
      case -2
        appendError("You can not apply more than the total amount of the advance billing")
      case -3
        appendError("The AR GL account is not valid")
      case -4
        appendError("The default Sales GL account on the client or the company is missing or invalid")
      case -5
        appendError("There was an error creating the credit invoice")
      case -6
        appendError("There was an error creating the credit invoice line")
      case -7
        appendError("There was an error creating the advance bill record")
      case else
        appendError("There was an error creating the credit")
      end select
    else      
      ' The output keys are read only on success. On failure both stay 0 but are still sent to the
      ' client.
      creditkey = u.OverrideNull(db.GetParameterValue("@oCreditInvoiceKey"),0)
      newadvbillkey = u.Overridenull(db.GetParameterValue("@oNewInvoiceKey"),0)
    end if

    data.Add("CreditInvoiceKey", creditkey)
    data.Add("NewInvoiceKey", newadvbillkey)

    'get advbill lines
    db.RemoveParameters
    ' The refreshed lists are loaded whether or not the credit succeeded, so the client always
    ' gets the current applied state.
    db.AddParameter("@InvoiceKey", invoiceKey)
    db.AddParameter("@AdvanceBill", SqlDbType.Int, 1)
    db.AddParameter("@AppliedOnly", SqlDbType.Int, 1)
    Dim advbills as datatable = db.ExecuteDataTable(CommandType.StoredProcedure, "sptInvoiceAdvanceBillGetApplyList")

    'get advbill taxes
    db.RemoveParameters
    ' Tax rows are matched by AdvBillInvoiceKey, which is the same key the credit was created
    ' from.
    Dim sql As String = "select * from   tInvoiceAdvanceBillTax (nolock) where  AdvBillInvoiceKey = " & invoiceKey
    Dim advbilltaxes as datatable = db.ExecuteDataTable(CommandType.Text, sql)

    data.Add("advbills", advbills)
    data.Add("advbilltaxes", advbilltaxes)
    setEndTime()

    return response

  End Function

  ''' <summary>
  ''' Loads the advance bills for a client and GL company together with their tax rows. The
  ''' procedure must return at least two result sets: the first becomes advbills and the second
  ''' advbilltaxes.
  ''' </summary>
  Public Function advbillGetUnapplied(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response
    invoiceKey = u.OverrideBlank(parms("InvoiceKey"),0,"")
    Dim glcompkey As long = u.OverrideBlank(parms("GLCompanyKey"),0,"")
    Dim clientkey As long = u.OverrideBlank(parms("ClientKey"),0,"")
    Dim advancebill As integer = u.OverrideBlank(parms("AdvanceBill"),0,"")
    ' currencyid is read from the request but is not passed to the procedure.
    Dim currencyid As string = u.OverrideBlank(parms("CurrencyID"),"")
    
    db.RemoveParameters
    db.AddParameter("@ClientKey", clientkey)
    db.AddParameter("@GLCompanyKey", glcompkey)
    db.AddParameter("@InvoiceKey", invoiceKey)
    db.AddParameter("@AdvanceBill", advancebill)
    Dim ds As DataSet = db.ExecuteDataset("sptInvoiceAdvanceBillGetApplyListDetails")
    addTable(ds.Tables(0), "advbills")
    addTable(ds.Tables(1), "advbilltaxes")

    setEndTime()
    Return response

  End Function	

#End Region

#Region " <Invoice Appl Functions> "

	''' <summary>
	''' Returns the procedure's return code, or -9999 if an exception is thrown before that code is
	''' read. Only -1 gets a specific row message; other negative codes are returned without one.
	''' </summary>
	Private Function updateInvoiceHeader(ByVal val as ASObject) As Long
    Dim error_code As Long = -9999

    'update the header
    Try
      db.RemoveParameters
      db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(val("InvoiceKey")))
      db.ExecNonQuery("sptInvoiceUpdate")
      error_code = db.ReturnValue

      If error_code < 0 Then
        Select Case db.ReturnValue
          Case -1
            appendError("You can not update a posted Invoice", "row")
        End Select
      End If
    Catch ex as exception
      appendError(ex.Message & " ")
    End Try

    Return error_code

  End Function

  ''' <summary>
  ''' Applies invoice applications for companyKey through one procedure call. Codes -1 and -2 both
  ''' report over-application, -3 reports a missing AR account, and -9999 means an exception was
  ''' caught.
  ''' </summary>
  Private Function updateInvoiceAppl(ByVal val as ASObject) As Long

    Dim error_code As Long = -9999

    Try
      db.RemoveParameters
      db.AddParameter("@CompanyKey", companyKey)
      db.ExecNonQuery("sptInvoiceApplUpdate")
      error_code = db.ReturnValue

      If error_code < 0 Then
        Select Case error_code
          Case -1
            AppendError("You can not apply more than the total amount of the invoice", "row")
          Case -2
            AppendError("You can not apply more than the total amount of the Invoice", "row")
          Case -3
            AppendError("One or more of the invoices does not have a valid AR Account", "row")
        End Select
      End If
		Catch ex as exception
			AppendError(ex.Message & " ")

		End Try

    return error_code

  End Function

  ''' <summary>
  ''' Any negative return from the over-apply procedure is reported as an over-application error.
  ''' </summary>
  Private Sub OverApplyInvoice(ByVal val as ASObject)
    Try
      db.RemoveParameters
      db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(val("InvoiceKey")))
      db.ExecNonQuery("sptInvoiceApplOverApplyInvoice")
      If db.ReturnValue < 0 Then
        appendError("You can not apply more than the total amount of the Invoice", "row")
      End If
    Catch ex as exception
			appendError(ex.Message & " ")
    End Try
  End Sub

  ''' <summary>
  ''' Return codes are only examined when the db helper recorded no errors. Exceptions are not
  ''' caught here and reach the caller.
  ''' </summary>
  Private Sub deleteInvoiceAppl(ByVal val as ASObject)

    db.RemoveParameters      
    db.AddParameter("@InvoiceApplKey", SqlDbType.Int, 16, val("InvoiceApplKey"))
    db.ExecNonQuery("sptInvoiceApplDelete")
    If db.ErrorCount = 0 Then            
      If db.ReturnValue < 0 Then
        Select Case db.ReturnValue
          Case -2
            AppendError("This value can not be deleted as it would cause the applied amount to be greater than the Invoice amount", "row")
          Case -1
            AppendError("This value could not be deleted", "row")

        End Select
      End If              
    End If    
  End Sub

#End Region

	''' <summary>
	''' A positive single InvoiceKey takes precedence over the list. Otherwise InvoiceKeys is split
	''' on commas: "12,15" deletes 12 and then 15. The failure of one key does not stop the others,
	''' and all errors collect in the response.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then return response
		Dim invoicekey As Long = u.OverrideBlank(parms("InvoiceKey"),0,"")
    Dim invoicekeys As string = u.OverrideBlank(parms("InvoiceKeys"),"")

    if invoicekey > 0 then
      deleteClientInvoice(invoicekey)
    elseif invoicekeys <> "" then
      Dim splitinvoicekeys() As string = invoicekeys.Split(new Char(){","c})      
      ' The loop variable is the Long declared above, so each string piece is converted to Long as
      ' it is assigned.
      For Each invoicekey In splitinvoicekeys
        deleteClientInvoice(invoicekey)
      Next
    end if
    return setResponse()
	End Function
	
	''' <summary>
	''' Deletes one invoice and logs the deletion. It returns False when the invoice does not exist,
	''' and blocked deletes only append a row error.
	''' </summary>
	private function deleteClientInvoice (ByVal invoiceKey as Long) as Boolean

    Dim fn As New GALTEVIO.Framework.Functions
    Dim dbs As New GALTEVIO.Framework.DBSession

    Dim drInv As DataRow
    Dim invoiceNumber As String = ""
    Dim clientID As String = ""
    Dim invoiceAmount As Double = 0
    Dim err_msg As String = ""

    'get the invoicenumber, client key, total
    db.RemoveParameters
    db.AddParameter("@InvoiceKey", invoiceKey)
    ' The invoice is read before the delete because its number, client, total and project are
    ' needed for the log entry once the row is gone.
    drInv = db.ExecuteDataRow("sptInvoiceGet")
    If IsNothing(drInv) Then 
      Return False
    End If

    invoiceNumber = u.OverrideNull(drInv("InvoiceNumber"))
    clientID = u.OverrideNull(drInv("ClientID"))
    invoiceAmount = u.OverrideNull(drInv("InvoiceTotalAmount"),0,2)

    Dim projKey As Long = u.OverrideNull(drInv("ProjectKey"),0)

    'and, delete!
    db.RemoveParameters
    db.AddParameter("@InvoiceKey", invoiceKey)
    db.ExecNonQuery("sptInvoiceDelete")
    ' Return codes are only examined when the db helper recorded no errors. A negative code means
    ' the delete was refused for the listed reason.
    If db.ErrorCount = 0 Then          
    	If db.ReturnValue < 0 Then      		
    		Select Case db.ReturnValue      		      		
    			case -1
										AppendError("You cannot delete an Invoice that has Payments applied to it.", "row")
						Case -2
								AppendError("You can not delete an invoice with detail that has been posted to the GL WIP", "row")      							
    			Case -3
    					AppendError("You can not delete a posted invoice", "row")
    			Case -4
    					AppendError("You can not delete an advance billing invoice that has been applied to other invoices", "row")
    			Case -5
    					AppendError("You can not delete a credit invoice that has been applied to other invoices", "row")
					Case -6
									AppendError("You can not delete an invoice with prebilled orders when those orders have Vendor Invoices applied<br>This would cause a possible accrual problem.", "row")      							
    			Case -7
    					AppendError("You can not delete an invoice applied to an advance billing invoice ", "row")
    			Case -8
    					AppendError("You can not delete an invoice with a credit applied", "row")
    			Case -9
    					AppendError("You can not delete this invoice if it is a parent invoice and its split invoices still exists", "row")
    			Case -10
    					AppendError("You can not delete this invoice because it is voided", "row")
    			Case -11
    					AppendError("You can not delete this invoice because underlying transactions are linked to closed projects", "row")
    			End Select
    	Else          		
    		' For invoice INV100 with a total of 250.5, the message logged is "Invoice INV100 was
    		' deleted (Total: 250.5)".
    		err_msg = "Invoice " & invoiceNumber & " was deleted"      		
    		err_msg += " (Total: " & invoiceAmount & ")"

    		dbs.Load("user", userKey)
    		fn.LogEvent(dbs, "Client Invoice", invoiceKey, ACTION_DELETED, projKey, err_msg, invoiceNumber, clientID)
			End If
		End If    	
    
  end function

  ''' <summary>
  ''' Posts one invoice to the GL. On failure it builds the posting error message with the relevant
  ''' closing date. On success it logs a Posted event using the invoice number and client read back
  ''' after posting.
  ''' </summary>
  Public Function post(ByVal request As ASObject) As ASObject

    'DBSession object loads the session state once into a instance of the DBSession
    'Functions object provides library of functions
    If Not initRequest(request) Then Return response
    Dim fn As New GALTEVIO.Framework.Functions
    Dim dbs As New GALTEVIO.Framework.DBSession
    dbs.Load("user", userKey)

    Dim drInv As DataRow
    Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"),0,"")
    Dim invoiceNumber As String = ""
    Dim clientID As String = ""

    Dim headervals As ASObject = parms("header")
    Dim projKey As Long = u.OverrideBlank(headervals("ProjectKey"),0,"")
    Dim glCompanyKey As Long = u.OverrideBlank(headervals("GLCompanyKey"),0,"")
    Dim glClosedDate As String
    ' The per-company closing date is used only when the session enables multi-company closing and
    ' the header carries a GL company. Otherwise the session-wide closing date applies. The date
    ' only feeds the error message.
    If dbs.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
      Dim drGLCompany As DataRow
      drGLCompany = fn.GetGLCompanyRow(glCompanyKey)
      glClosedDate = u.OverrideNull(drGLCompany("GLCloseDate"),"")
    Else
      glClosedDate = dbs.Session("GL_GLClosedDate")
    End If

    Try
      db.RemoveParameters
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@InvoiceKey", invoiceKey)
      db.ExecNonQuery("spGLPostInvoice")

      If db.ReturnValue < 0 then

        'return error
        appendError(fn.GetPostingErrorMessage(
          "INVOICE", db.ReturnValue, u.ToLocalDate(glClosedDate, dbs.Culture)), "row")

      else          		
      
        db.RemoveParameters
        db.AddParameter("@InvoiceKey", invoiceKey)
        ' The invoice is reloaded only to label the log entry. If it is not found, the number and
        ' client stay empty strings and the event is still logged.
        drInv = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
        If Not IsNothing(drInv) Then
          invoiceNumber = u.OverrideNull(drInv("InvoiceNumber"), "")
          clientID = u.OverrideNull(drInv("ClientID"), "")
        End If

   		  fn.LogEvent(dbs, "Client Invoice", invoiceKey, ACTION_POSTED, projKey, "Invoice  " & invoiceNumber & " was posted", invoiceNumber, clientID)

      end if

    Catch ex As Exception
      appendError(ex.Message)

    End Try

    return setResponse()
		
	End Function

End Class
End Namespace
