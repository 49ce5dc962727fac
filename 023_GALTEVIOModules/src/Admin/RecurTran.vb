' Handles recurring-transaction requests from ASObject payloads: reading one recurring transaction
' with its users and recurrences, saving it and its user selections, deleting it, and generating
' real transactions from it; a small grid editor for report groups sits alongside. Each public
' request handler first calls initRequest, returns the existing response if that fails, fills
' stored-procedure parameters and ends with setResponse. The generate handlers load a DBSession
' for the current user into the field s before canGenerate reads rights from it, so that load must
' come first. GenerateRecurringTransactions generates every listed item and matches notification
' rows to each by RecurTranKey.
Imports System.Web
Imports System.configuration
Imports System.web.mail
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Admin
	Public Class RecurTran
		Inherits TransactionEntryBase
		
		''' <summary>
		''' Set only by the generate handlers and read by canGenerate and
		''' SendRecurringTransactionEmail, so those two depend on a prior Load for the current user.
		''' </summary>
		Private s As GALTEVIO.Framework.DBSession

#Region "Setup"

		Public Sub New()
		End Sub
		
#End Region
		
#Region "Get Data"

		Public Overrides Function getData(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If
			
			'get dataset and return
			If u.OverrideNull(parms("RecurTranKey"), 0) > 0 Then
				' A missing or non-positive RecurTranKey skips this block, so the response carries
				' no tables rather than an error.
				d.RemoveParameters(False)
				d.AddParameter("@RecurTranKey", parms("RecurTranKey"), 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				Dim ds As DataSet = d.ExecuteDataset("sptRecurTranGetDetail")
				' The procedure's result sets are taken by position: 0 is the recurring header, 1
				' the users, 2 the recurrences; changing their order in the procedure would attach
				' rows under the wrong names.
				addTable(ds.Tables(0), "recurTran", "")
				addTable(ds.Tables(1), "users", "")
				addTable(ds.Tables(2), "recurrences", "")
			End If
			
			Return setResponse()
		End Function

#End Region
		
#Region "Update Data"

		''' <summary>
		''' Saves the header from parms("recurTran"), then applies each changed user selection from
		''' parms("users").updatedItems against the saved key.
		''' </summary>
		Public Overrides Function updateData(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If
			'get the data
			
			Dim dataItem As ASObject = parms("recurTran")
			d.RemoveParameters(False)
			d.AddParameter("@RecurTranKey", u.OverrideBlank(dataItem("RecurTranKey"), 0, ""), 0, 0)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@Description", u.OverrideBlank(dataItem("Description")), 0, 0)
			d.AddParameter("@Entity", u.OverrideBlank(dataItem("Entity")), 0, 0)
			d.AddParameter("@EntityKey", u.OverrideBlank(dataItem("EntityKey"), 0, ""), 0, 0)
			' Blank values fall back to the text defaults "Never" and "None" rather than to 0 like
			' the numeric fields.
			d.AddParameter("@ReminderOption", u.OverrideBlank(dataItem("ReminderOption"), "Never"), 0, 0)
			d.AddParameter("@Frequency", u.OverrideBlank(dataItem("Frequency"), "None"), 0, 0)
			' NextDate is the only parameter given an explicit SqlDbType, SmallDateTime.
			d.AddParameter("@NextDate", SqlDbType.SmallDateTime, u.DBValue(dataItem("NextDate")))
			d.AddParameter("@NumberRemaining", u.OverrideBlank(dataItem("NumberRemaining"), 0, ""), 0, 0)
			d.AddParameter("@DaysInAdvance", u.OverrideBlank(dataItem("DaysInAdvance"), 0, ""), 0, 0)
			d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""), 0, 0)
			d.AddParameter("@CreateAsApproved", u.OverrideBlank(dataItem("CreateAsApproved"), 0, ""), 0, 0)
			d.ExecNonQuery("sptRecurTranUpdate")
			' Only -1 yields a message (duplicate ID); other negative returns add no error and
			' leave response("key") unset.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then appendError("A RecurTran already exists with this ID", "row", "", "")
			Else
				response("key") = d.ReturnValue
			End If
			
			'users
			Dim users As ASObject = parms("users")
			If users IsNot Nothing Then
				Dim items As Array = users("updatedItems")
				If items IsNot Nothing Then
					Dim i As Int16
					For i = 0 To items.Length - 1
						d.RemoveParameters(False)
						' If() takes the new key when the header save set one, else the incoming
						' RecurTranKey; e.g. a save returning 57 links users to 57, while a -1
						' result falls back to the key the client sent.
						d.AddParameter("@RecurTranKey", If(response("key"), dataItem("RecurTranKey")), 0, 0)
						d.AddParameter("@UserKey", items(i)("UserKey"), 0, 0)
						' A missing userSelected is sent as 0.
						d.AddParameter("@Selected", u.OverrideNull(items(i)("userSelected"), 0), 0, 0)
						d.ExecNonQuery("sptRecurTranUserUpdate")
					Next i
				End If
			End If
			
			Return setResponse()
		End Function
		
		Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If
			d.RemoveParameters(False)
			' Deletes by RecurTranKey alone; unlike getData and updateData, no CompanyKey is
			' passed.
			d.AddParameter("@RecurTranKey", u.OverrideBlank(parms("RecurTranKey"), 0, ""), 0, 0)
			d.ExecNonQuery("sptRecurTranDelete")
			
			Return setResponse()
		End Function

#End Region
		
#Region "Custom Methods"
		
		''' <summary>
		''' Maps an entity code to the right name checked in s; e.g. "RECEIPT" checks
		''' "billingpayments". Any code outside the six cases, including an empty string, returns
		''' False.
		''' </summary>
		Private Function canGenerate(ByVal entity As String) As Boolean
			'does this user have access to use this entry?
			canGenerate = False
			
			Select Case entity
				Case "VOUCHER"
					canGenerate = s.Right("purch_editvoucher")
				Case "PAYMENT"
					canGenerate = s.Right("purch_editpayment")
				Case "INVOICE"
					canGenerate = s.Right("billingeditinvoice")
				Case "RECEIPT"
					canGenerate = s.Right("billingpayments")
				Case "GENJRNL"
					canGenerate = s.Right("gl_journalentry")
				Case "CREDITCARD"
					canGenerate = s.Right("purch_usecreditcard")
			End Select
		End Function
		
		Public Function generate(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If

			d.RemoveParameters(False)
			' This single @RecurTranKey parameter serves both the Entity lookup below and
			' sptRecurTranGenerate, since nothing removes parameters between the two calls.
			d.AddParameter("@RecurTranKey", u.OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""), 0, 0)
			s = New GALTEVIO.Framework.DBSession
			s.Load("user", userKey, False)
			' The entity is read from the stored row, not from the request, and a missing row
			' becomes "", which canGenerate refuses.
			If Not canGenerate(u.OverrideNull(d.ExecScalar(CommandType.Text, "select Entity from tRecurTran (nolock) where RecurTranKey = @RecurTranKey"), "")) Then
				appendError("You do not have the right to create this kind of transaction", "row", "", "")
				Return setResponse()
			End If
			Try
				d.ExecNonQuery("sptRecurTranGenerate")
			Catch ex As Exception
				appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
			End Try
			' newKey is added whether or not the generate call threw, and it holds the ReturnValue
			' as it stands after that call.
			data.Add("newKey", d.ReturnValue)
			
			Return setResponse()
		End Function

		
		''' <summary>
		''' Generates each item in parms("selectedItems") that the user has the right for; only a
		''' single selection reports back the new key and entity.
		''' </summary>
		Public Function generateMultiple(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If
			
			Dim selectedItems As Array = parms("selectedItems")
			Dim entity As String = ""
			
			' An empty selection returns before any session load or database call.
			If selectedItems.Length = 0 Then
				Return setResponse()
			End If
			
			'load up session object
			s = New GALTEVIO.Framework.DBSession
			s.Load("user", userKey, False)
			
			' With exactly one item the caller gets newKey and Entity in data; with several, no
			' keys are returned, only errors.
			If selectedItems.Length = 1 Then
				entity = u.OverrideBlank(selectedItems(0)("Entity"), "")
				If Me.canGenerate(entity) Then
					d.RemoveParameters(False)
					d.AddParameter("@RecurTranKey", u.OverrideBlank(selectedItems(0)("RecurTranKey"), 0, ""), 0, 0)
					Try
						d.ExecNonQuery("sptRecurTranGenerate")
					Catch ex As Exception
						appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
					End Try
					data.Add("newKey", d.ReturnValue)
					data.Add("Entity", entity)
				Else
					appendError("You do not have the right to create this kind of transaction", "row", "", "")
				End If
			Else
				Dim i As Int16
				Dim noRight As Boolean
	
				' Items without the right are skipped silently here; one shared message is
				' appended after the loop, however many were skipped.
				For i = 0 To selectedItems.Length - 1
					entity = u.OverrideBlank(selectedItems(i)("Entity"), "")

					If canGenerate(entity) Then
						d.RemoveParameters(False)
						d.AddParameter("@RecurTranKey", u.OverrideBlank(selectedItems(i)("RecurTranKey"), 0, ""), 0, 0)
						Try
							d.ExecNonQuery("sptRecurTranGenerate")
						Catch ex As Exception
							' Each failure appends its own error and the loop continues with the
							' next item.
							appendError("The recurring transaction could not be generated updated. " & ex.Message, "row", "", "")
						End Try
					Else
						noRight = True
					End If
				Next i				

				If noRight Then
					Me.appendError("Some transactions could not be created because you do not have the right to do so", "row", "", "")
				End If
			End If
			
			Return setResponse()

		End Function
		
		''' <summary>
		''' Runs the same batch generation as the unattended path, but with s loaded for the
		''' requesting user, whose culture then formats amounts in the notification text.
		''' </summary>
		Public Function generateAutomatic(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) = False Then
				Return response
			End If
			
			'load up session object
			s = New GALTEVIO.Framework.DBSession
			s.Load("user", userKey, False)
			
			GenerateRecurringTransactions()
			
			Return setResponse()
		End Function
		
		''' <summary>
		''' Lists items in automatic mode, generates each, and on a positive new key builds
		''' notification text for every valid email tied to that item; a non-positive key is turned
		''' into a log message.
		''' </summary>
		Public Sub GenerateRecurringTransactions()
			LogMessage("Checking for Recurring Transactions")
			
			Try
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", 0, 0, 0)
				d.AddParameter("@UserKey", 0, 0, 0)
				d.AddParameter("@AutomaticMode", 1, 0, 0)
				' Zero company and user keys with AutomaticMode 1 ask for the automatic list
				' rather than one company's or user's items.
				Dim dv As DataView = d.ExecuteDataView("sptRecurTranGetList")
				
				If d.Populated Then
					Dim itemKey As Long
					Dim companyKey As Long
					Dim entity As String
					Dim id As String
					Dim sEmail As String
					Dim newKey As Long
					Dim lastMsg As String
					
					d.RemoveParameters(False)
					
					' The notify list is loaded once, without parameters, and narrowed per item by
					' RowFilter instead of being queried again for each transaction.
					Dim notifyView As DataView = d.ExecuteDataView("sptRecurTranGetNotifyList")
					For Each dr As DataRowView In dv
						itemKey = CLng(dr("RecurTranKey"))
						entity = CStr(dr("Entity"))
						id = u.OverrideNull(dr("TransactionReference"))

						' This inner Try keeps one failing item from stopping the rest; only
						' errors before or around the loop reach the outer handler.
						Try
							d.RemoveParameters(False)
							d.AddParameter("@RecurTranKey", itemKey, 0, 0)
							d.ExecNonQuery("sptRecurTranGenerate")
							
							newKey = d.ReturnValue
							
							'send out emails
							If newKey > 0 Then
								' e.g. itemKey 42 gives the filter "RecurTranKey = 42", leaving
								' only that item's recipients in notifyView.
								notifyView.RowFilter = "RecurTranKey = " & itemKey
								If notifyView.Count > 0 Then
									Dim dvr As DataRowView
									
									For Each dvr In notifyView
										' This local companyKey hides the inherited one inside
										' this block and holds each recipient row's company.
										companyKey = CLng(u.OverrideNull(dvr("CompanyKey")))
										sEmail = u.OverrideNull(dvr("Email"), "")
										
										If u.ValidateEMail(sEmail, "") Then
											SendRecurringTransactionEmail(companyKey, sEmail, entity, newKey)
										End If
									Next dvr
								End If
							Else
								' Negative codes from sptRecurTranGenerate are grouped by entity:
								' -1xxx vendor invoice, -2xxx client invoice, -3xxx payment, -4xxx
								' receipt, -5xxx journal entry. E.g. -4001 with reference "R-12"
								' yields "The receipt R-12 has been applied to vendor invoices"; 0
								' yields no message.
								Select Case newKey
									Case -5010
										lastMsg = "An unexpected error occurred for journal entry " & id
									Case -4010
										lastMsg = "An unexpected error occurred for receipt " & id
									Case -4001
										lastMsg = "The receipt " & id & " has been applied to vendor invoices"
									Case -3010
										lastMsg = "An unexpected error occurred for payment " & id
									Case -3001
										lastMsg = "The payment " & id & " has been applied to vendor invoices"
									Case -2010
										lastMsg = "An unexpected error occurred for client invoice " & id
									Case -2002
										lastMsg = "An error occurred  while generating a transaction number for " & id 
									Case -2001
										lastMsg = "The client invoice " & id & " is linked to a detailed transactions"
									Case -1010
										lastMsg = "An unexpected error occurred for vendor invoice " & id
									Case -1001
										lastMsg = "The vendor invoice " & id & " is linked to a PO"
									Case 0
										lastMsg = ""
									Case Else
										lastMsg = "An unexpected error occurred for " & id
								End Select
								
								If Len(lastMsg) > 0 Then LogMessage(lastMsg)
							End If
						Catch ex As Exception
							LogMessage(ex.Message & ex.StackTrace, True)
						End Try
					Next dr
				Else
					LogMessage("No recurring transactions to generate")
				End If
			
			Catch ex As System.Exception
				LogMessage(ex.Message & ex.StackTrace, True)
			End Try
		End Sub
		
		''' <summary>
		''' Looks up the new transaction through sptRecurTranGetNotifyInfo and builds a text body
		''' from its first row, with amounts formatted to two decimals in the culture read from s.
		''' An entity outside the five cases, or an empty result, leaves the body empty.
		''' </summary>
		Private Sub SendRecurringTransactionEmail(lCompanyKey As Long, sEmail As String, sEntity As String, lEntityKey As Long)
			Dim lUserCulture As Long = s.Culture
			
			d.RemoveParameters(False)
			d.AddParameter("@Entity", sEntity, 0, 0)
			d.AddParameter("@EntityKey", lEntityKey, 0, 0)
			
			Dim view As DataView = d.ExecuteDataView("sptRecurTranGetNotifyInfo")
			If d.Populated Then
				Dim m As String = "The following transaction has been created from a recurring transaction"
				Dim sMsgBody As String = "" 
				Dim dAmount As Double

				Select Case sEntity
					Case "INVOICE"
						sMsgBody = ControlChars.CrLf
						sMsgBody &= "The following client invoice has been generated" & ControlChars.CrLf
						sMsgBody &= "Invoice #: " & u.OverrideNull(view(0)("InvoiceNumber")) & ControlChars.CrLf
						sMsgBody &= "Client: " & u.OverrideNull(view(0)("ClientName")) & ControlChars.CrLf
						dAmount = u.OverrideNull(view(0)("BilledAmount"), 0R, 2)
						sMsgBody &= "Billed Amount: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
					Case "VOUCHER"
						sMsgBody = ControlChars.CrLf
						sMsgBody &= "The following vendor invoice has been generated" & ControlChars.CrLf
						sMsgBody &= "Invoice #: " & u.OverrideNull(view(0)("InvoiceNumber")) & ControlChars.CrLf
						sMsgBody &= "Vendor: " & u.OverrideNull(view(0)("VendorName")) & ControlChars.CrLf
						dAmount = u.OverrideNull(view(0)("VoucherTotal"), 0R, 2)
						sMsgBody &= "Amount: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
					Case "GENJRNL"
						sMsgBody = ControlChars.CrLf
						sMsgBody &= "The following journal entry has been generated" & ControlChars.CrLf
						sMsgBody &= "Journal #: " & u.OverrideNull(view(0)("JournalNumber")) & ControlChars.CrLf
						' Journal entries report both totals, so dAmount is reused for debits and
						' then credits.
						dAmount = u.OverrideNull(view(0)("DebitTotal"), 0R, 2)
						sMsgBody &= "Debits: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
						dAmount = u.OverrideNull(view(0)("CreditTotal"), 0R, 2)
						sMsgBody &= "Credits: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
					Case "PAYMENT"
						sMsgBody = ControlChars.CrLf
						sMsgBody &= "The following payment has been generated" & ControlChars.CrLf
						sMsgBody &= "Vendor: " & u.OverrideNull(view(0)("VendorName")) & ControlChars.CrLf
						dAmount = u.OverrideNull(view(0)("PaymentAmount"), 0R, 2)
						sMsgBody &= "Payment Amount: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
					Case "RECEIPT"
						sMsgBody = ControlChars.CrLf
						sMsgBody &= "The following receipt has been generated" & ControlChars.CrLf
						sMsgBody &= "Reference #: " & u.OverrideNull(view(0)("ReferenceNumber")) & ControlChars.CrLf
						sMsgBody &= "Client: " & u.OverrideNull(view(0)("ClientName")) & ControlChars.CrLf
						dAmount = u.OverrideNull(view(0)("CheckAmount"), 0R, 2)
						sMsgBody &= "Check Amount: " & u.FormatNumber(dAmount, lUserCulture, 2) & ControlChars.CrLf
				End Select
			End If
		
		End Sub
		
		
		Private Sub LogMessage(ByVal ms As String, Optional ByVal ForceWrite As Boolean = False)
			'disabling this for now, just so nobody gets any unwanted reminders

		End Sub
		
#End Region
	End Class
	
	''' <summary>
	''' Grid editor for report groups; the constructor gives the base class the table, key field, ID
	''' field and request parameter name it works from.
	''' </summary>
	Public Class ReportGroup
		Inherits GridEntryBase

		Public Sub New()
			' set base class values
			tableName = "tReportGroup"
			primaryKeyField = "ReportGroupKey"
			idField = "GroupName"
			dataItemParm = "ReportGroup"
		End Sub
		
		''' <summary>
		''' A negative ReturnValue from sptReportGroupDelete is reported against this key under
		''' "delete" and returns False, so the caller can tell which row failed.
		''' </summary>
		Public Overrides Function deleteData(ByVal key As Long) As Boolean
			d.RemoveParameters(False)
			d.AddParameter("@ReportGroupKey", key, 0, 0)
			d.ExecNonQuery("sptReportGroupDelete")
			If d.ReturnValue < 0 Then
				appendError("This Report Group could not be deleted.", "delete", key, "")
				Return False
			End If
			Return True
		End Function
		
		''' <summary>
		''' Ignores key and id and always returns every report group of the current company.
		''' </summary>
		Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			Return d.ExecuteDataTable("sptReportGroupGet")
		End Function

		Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet	
			Return Nothing
		End Function
		
		' Public method, this must be implemented
		Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
			' Returns the saved key, also storing it in data under primaryKeyField
			' ("ReportGroupKey"); any exception becomes a row error and a return of -1.
			Try
				d.RemoveParameters(False)
				d.AddParameter("@ReportGroupKey", u.OverrideBlank(dataItem("ReportGroupKey"), 0, ""), 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				' GroupName goes through DBValue instead of OverrideBlank, so it gets no 0 default
				' like the numeric fields.
				d.AddParameter("@GroupName", u.DBValue(dataItem("GroupName")), 0, 0)
				d.AddParameter("@GroupType", u.OverrideBlank(dataItem("GroupType"), 0, ""), 0, 0)
				d.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem("DisplayOrder"), 0, ""), 0, 0)
				d.ExecNonQuery("sptReportGroupUpdate")
				Dim key As Long = d.ReturnValue
				data(primaryKeyField) = key
				Return key
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
				Return -1
			End Try
		End Function
		
	End Class
End Namespace
