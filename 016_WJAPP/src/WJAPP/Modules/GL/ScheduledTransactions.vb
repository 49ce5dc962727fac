' Server-side handler for scheduled (recurring) transactions. It lists and loads them, saves and
' deletes them, and repoints their master transaction. It also maintains the users attached to
' each one and generates real transactions from them, one at a time, in batches or in an automatic
' pass. Most public methods start with initRequest and return setResponse, and they clear
' parameters with RemoveParameters before building each new call so that earlier values do not
' carry over. Each change to a record or its users ends with a real-time notification carrying the
' recurring transaction key. The generate paths load a DBSession into s first, because canGenerate
' and the e-mail builder read rights and culture from it.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports WJAPP.ModuleData
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Billing

Namespace WJAPP.Modules.GL
Public Class ScheduledTransactions
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	''' <summary>
	''' Returns f so that the preference lookup and event logging in generate can go through wjdb.
	''' </summary>
	Private ReadOnly Property wjdb As GALTEVIO.Framework.Functions
		Get
			Return f
		End Get
	End Property

	''' <summary>
	''' Session for the current user. Only generate, generateMultiple and generateAutomatic create
	''' and load it, so canGenerate and SendRecurringTransactionEmail depend on one of those having
	''' run first.
	''' </summary>
	Dim s As DBSession

	''' <summary>
	''' Sends a scheduledTransactionUpdated event for the company and logged-in user, with the
	''' recurring transaction key as the only payload field. It is called after insert, update,
	''' delete, master change and both user changes.
	''' </summary>
	Private Sub scheduledTransactionUpdatedRTN(ByVal recurTranKey As Long)
		Dim p As New ASObject

		p("recurTranKey") = recurTranKey
		realTimeNotification(companyKey, loggedUserKey, "scheduledTransactionUpdated", p)
	End Sub

	' ungrouped methods ********************************************************

	Function loadList(request As ASObject) As ASObject
		Dim sSQL As String
		Dim search As ASObject
		Dim iReadyToGenerate As Long

		If Not initRequest(request, , False) Then Return response

		If Not hasRight("adminsetup_GLSettings|menu_todayAccounting") Then Return setResponseAccessDenied()

		' Package setup runs only while the client has not yet flagged the package as loaded.
		If Not loaded("loaded") Then packageSetup(data, "",, , "scheduledTransactions")

		search = parms("search")
		' A blank ReadyToGenerate becomes 0, so any value other than 1 produces the full listing.
		iReadyToGenerate = OverrideBlank(search("ReadyToGenerate"), 0, "")

		d.RemoveParameters()

		' For the "ReadyOnly" special case, we select a different stored proc
		' (using all the same parameters) to check for automatic entry of recurring
		' transactions the next time the user switches to fullaccess.

		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)

		' For example, {ReadyToGenerate: 1, AsOfDate: today} sends @ReadyOnly=1 plus the date,
		' while {ReadyToGenerate: 0} sends @ReadyOnly=0 and no @AsOfDate parameter at all.
		If iReadyToGenerate = 1 Then
			d.AddParameter("@ReadyOnly", 1)
			d.AddParameter("@AsOfDate", SqlDbType.SmallDateTime, DBValue(search("AsOfDate")))
		Else
			d.AddParameter("@ReadyOnly", 0)
		End If
		' The result set reaches the client under the table name transactions.
		addTable(d.ExecuteDataTable("sptRecurTranGetListing"), "transactions")

		Return setResponse()
	End Function

	Function loadRecurTran(request As ASObject) As ASObject
		Dim rtn As DataSet

		If Not initRequest(request, , False) Then Return response

		If Not loaded("loaded") Then packageSetup(data, "",, , "scheduledTransaction")

		' A missing or zero key skips the query, so the response carries only the package setup.
		If OverrideNull(parms("RecurTranKey"), 0) > 0 Then

			d.RemoveParameters()
			d.AddParameter("@RecurTranKey", parms("RecurTranKey"))
			d.AddParameter("@CompanyKey", companyKey)
			rtn = d.ExecuteDataset("sptRecurTranGetDetail")

			' The first row of result set 0 becomes the recurTran object, so that set must contain
			' a row for this key and company. Result set 3 supplies the users and set 2 the
			' recurrences; set 1 is not sent.
			data.Add("recurTran", getASObjectFromDataRow(rtn.Tables(0).Rows(0)))
			addTable(rtn.Tables(3), "users")
			addTable(rtn.Tables(2), "recurrences")

		End If

		Return setResponse()
	End Function

#Region "Data Methods"
	''' <summary>
	''' Creates a recurring transaction for an existing entity by calling the update procedure with
	''' key 0. The defaults are Not Scheduled, frequency None, next date today, 99999 remaining,
	''' active, create as approved, and UpdateMasterTransaction set.
	''' </summary>
	Function insertData(request As ASObject) As ASObject
		Dim sEntity As String
		Dim lEntityKey As Long

		If Not initRequest(request, , False) Then Return response

		sEntity = OverrideBlank(parms("Entity"), "")
		' A blank EntityKey becomes 0.
		lEntityKey = OverrideBlank(parms("EntityKey"), 0, "")

		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", 0)
		d.AddParameter("@CompanyKey", companyKey)

		d.AddParameter("@Description", DBNull.Value)
		d.AddParameter("@Entity", sEntity)
		d.AddParameter("@EntityKey", lEntityKey)
		d.AddParameter("@ReminderOption", "Not Scheduled")
		d.AddParameter("@Frequency", "None")
		d.AddParameter("@NextDate", SqlDbType.SmallDateTime, Today)
		d.AddParameter("@NumberRemaining", 99999)
		d.AddParameter("@DaysInAdvance", 0)
		d.AddParameter("@Active", 1)
		d.AddParameter("@CreateAsApproved", 1)
		d.AddParameter("@UpdateMasterTransaction", 1)

		d.ExecNonQuery("sptRecurTranUpdate")

		' The procedure's return value is treated as the new key and goes both to the client and
		' to the notification.
		response("key") = d.ReturnValue
		scheduledTransactionUpdatedRTN(response("key"))

		Return setResponse()
	End Function

	''' <summary>
	''' Saves an edited record and tells the client whether its attached users changed, by counting
	''' tRecurTranUser rows before and after the save.
	''' </summary>
	Function updateData(request As ASObject) As ASObject
		Dim recurTran As ASObject
		Dim sSQL As String
		Dim lUserCount As Long
		Dim lUserCount2 As Object

		If Not initRequest(request, , False) Then Return response

		recurTran = parms("recurTran")

		' get the original user count

		sSQL = "select count(*) as UserCount from tRecurTranUser (nolock) where RecurTranKey = @RecurTranKey"
		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", OverrideBlank(recurTran("RecurTranKey"), 0, ""))
		' The count taken before the save is the baseline for the reloadUsers check below.
		lUserCount = d.ExecScalar(CommandType.Text, sSQL)

		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", OverrideBlank(recurTran("RecurTranKey"), 0, ""))
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Description", OverrideBlank(recurTran("Description")))
		d.AddParameter("@Entity", OverrideBlank(recurTran("Entity")))
		d.AddParameter("@EntityKey", OverrideBlank(recurTran("EntityKey"), 0, ""))
		' A blank reminder option or frequency falls back to the same values insertData uses.
		d.AddParameter("@ReminderOption", OverrideBlank(recurTran("ReminderOption"), "Not Scheduled"))
		d.AddParameter("@Frequency", OverrideBlank(recurTran("Frequency"), "None"))
		d.AddParameter("@NextDate", SqlDbType.SmallDateTime, DBValue(recurTran("NextDate")))
		d.AddParameter("@NumberRemaining", OverrideBlank(recurTran("NumberRemaining"), 0, ""))
		d.AddParameter("@DaysInAdvance", OverrideBlank(recurTran("DaysInAdvance"), 0, ""))
		d.AddParameter("@Active", OverrideBlank(recurTran("Active"), 0, ""))
		d.AddParameter("@CreateAsApproved", OverrideBlank(recurTran("CreateAsApproved"), 0, ""))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@NewApproverKey", OverrideBlank(recurTran("NewApproverKey"), 0, ""))

		d.ExecNonQuery("sptRecurTranUpdate")

		response("key") = d.ReturnValue
		' The notification uses the key sent by the client, while the after-count below is keyed
		' on the procedure's return value.
		scheduledTransactionUpdatedRTN(recurTran("RecurTranKey"))

		' If the user count has changed, pass back a flag so the client can reload
		' the users list from the database.

		sSQL = "select count(*) as UserCount from tRecurTranUser (nolock) where RecurTranKey = "
		' For example, 2 users before the save and 3 after sets reloadUsers = 1.
		sSQL = sSQL & d.ReturnValue
		d.RemoveParameters()
		lUserCount2 = d.ExecScalar(CommandType.Text, sSQL)

		' When the counts are equal, reloadUsers is left unset rather than set to 0.
		If lUserCount <> lUserCount2 Then response("reloadUsers") = 1

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes by key, with a blank key becoming 0, then notifies using the key exactly as it
	''' arrived in the request.
	''' </summary>
	Function deleteData(request As ASObject) As ASObject
		If Not initRequest(request, , False) Then Return response

		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", OverrideBlank(parms("RecurTranKey"), 0, ""))
		d.ExecNonQuery("sptRecurTranDelete")

		scheduledTransactionUpdatedRTN(parms("RecurTranKey"))

		Return setResponse()
	End Function

	''' <summary>
	''' Points the recurring transaction at a different master transaction, taken from the
	''' TransactionKey parameter, where a blank value becomes 0.
	''' </summary>
	Function updateMaster(request As ASObject) As ASObject
		If Not initRequest(request, , False) Then Return response

		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", OverrideBlank(parms("RecurTranKey"), 0, ""))
		d.AddParameter("@NewMasterTransactionKey", OverrideBlank(parms("TransactionKey"), 0, ""))
		d.ExecNonQuery("sptRecurTranUpdateMasterTransaction")

		scheduledTransactionUpdatedRTN(parms("RecurTranKey"))

		Return setResponse()
	End Function
#End Region

#Region "Users"
	''' <summary>
	''' Lists the users attached to one recurring transaction, ordered by first and last name.
	''' </summary>
	Function loadUsers(request As ASObject) As ASObject
		Dim lRecurTranKey As Long
		Dim sSQL As String

		If Not initRequest(request, , False) Then Return response

		lRecurTranKey = OverrideBlank(parms("RecurTranKey"), 0, "")

		' With SQL Server's default null concatenation, a null FirstName makes FirstName + ' '
		' null, so isnull drops it and only the last name shows.
		sSQL = "Select u.UserKey, isnull(u.FirstName + ' ', '') + u.LastName as UserName " & vbCrLf
		sSQL = sSQL & " From tUser u (nolock) " & vbCrLf
		sSQL = sSQL & " inner join  tRecurTranUser rtu (nolock) on u.UserKey = rtu.UserKey " & vbCrLf
		sSQL = sSQL & " Where rtu.RecurTranKey = " & lRecurTranKey & vbCrLf
		sSQL = sSQL & " Order By u.FirstName, u.LastName " & vbCrLf
		addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "users")

		Return setResponse()
	End Function

	''' <summary>
	''' Attaches each user in the array by calling the user-update procedure with Selected = 1, once
	''' per user. A single notification is sent after the loop, including when the array is empty.
	''' </summary>
	Function updateUsers(request As ASObject) As ASObject
		Dim lRecurTranKey As Long
		Dim users As Array

		If Not initRequest(request, , False) Then Return response

		lRecurTranKey = OverrideBlank(parms("RecurTranKey"), 0, "")

		users = parms("users")

		For i As Int16 = 0 To users.Length - 1
			d.RemoveParameters()
			d.AddParameter("@RecurTranKey", lRecurTranKey)
			d.AddParameter("@UserKey", users(i)("UserKey"))
			d.AddParameter("@Selected", 1)
			d.ExecNonQuery("sptRecurTranUserUpdate")
		Next

		scheduledTransactionUpdatedRTN(lRecurTranKey)

		Return setResponse()
	End Function

	''' <summary>
	''' Detaches one user through the same procedure as updateUsers, this time with Selected = 0.
	''' </summary>
	Function deleteUser(request As ASObject) As ASObject
		Dim lRecurTranKey As Long
		Dim lUserKey As Long

		If Not initRequest(request, , False) Then Return response

		lRecurTranKey = OverrideBlank(parms("RecurTranKey"), 0, "")
		lUserKey = OverrideBlank(parms("UserKey"), 0, "")

		d.AddParameter("@RecurTranKey", lRecurTranKey)
		d.AddParameter("@UserKey", lUserKey)
		d.AddParameter("@Selected", 0)
		d.ExecNonQuery("sptRecurTranUserUpdate")

		scheduledTransactionUpdatedRTN(lRecurTranKey)

		Return setResponse()
	End Function
#End Region

#Region "Generate"

	''' <summary>
	''' Maps an entity code to the right required to create that kind of transaction, checked
	''' against the loaded session s. For example, INVOICE checks billingeditinvoice. Any entity not
	''' listed, including a blank one, returns False.
	''' </summary>
	Private Function canGenerate(entity As String) As Boolean
		Dim can As Boolean = False

		Select Case entity
			Case "VOUCHER"
				can = s.Right("purch_editvoucher")
			Case "PAYMENT"
				can = s.Right("purch_editpayment")
			Case "INVOICE"
				can = s.Right("billingeditinvoice")
			Case "RECEIPT"
				can = s.Right("billingpayments")
			Case "GENJRNL"
				can = s.Right("gl_journalentry")
			Case "CREDITCARD"
				can = s.Right("purch_usecreditcard")
			Case "MISCCOST"
				can = s.Right("prjMiscExpense")
		End Select

		Return can
	End Function

	''' <summary>
	''' Generates one transaction from the recurTran parameter after a rights check. It then does
	''' entity-specific follow-up: a tax calculation for invoices when the company preference is on,
	''' and an activity log entry for journal entries.
	''' </summary>
	Function generate(request As ASObject) As ASObject
		Dim avalaraEnabled As Long
		Dim sMessage As String

		If Not initRequest(request, , False) Then Return response

		s = New GALTEVIO.Framework.DBSession
		' The session has to be loaded here, before canGenerate reads rights from it.
		s.Load("user", userKey)

		If Not canGenerate(OverrideBlank(parms("recurTran")("Entity"), "")) Then
			' Without the right, the method returns code -10003 and never calls the procedure.
			appendError("-10003", "row")
			Return setResponse()
		End If

		' A blank or missing preference counts as 0, meaning disabled.
		avalaraEnabled = OverrideBlank(wjdb.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

		d.RemoveParameters()
		d.AddParameter("@RecurTranKey", OverrideBlank(parms("recurTran")("RecurTranKey"), 0, ""))
		' An exception from the procedure is reported with its message, and none of the follow-up
		' steps run.
		Try
			d.ExecNonQuery("sptRecurTranGenerate")
		Catch ex As Exception
			appendError("The recurring transaction could not be generated updated. " & ex.Message, "row")
			Return setResponse()
		End Try

		' A negative return value is an error code passed straight to the client. Any other value
		' is treated as the new transaction key.
		If d.ReturnValue < 0 Then
			appendError(d.ReturnValue, "row")
		Else
			Dim lNewKey As Long
			lNewKey = d.ReturnValue
			data.Add("NewKey", d.ReturnValue)
			If avalaraEnabled <> 0 AndAlso parms("recurTran")("Entity") = "INVOICE" Then
				'Calculate invoice transaction taxes in Avalara
				Dim requestAvalara As New RemoteObjectRequest(request)
				Dim mClientInvoice As New Modules.Billing.ClientInvoice
				requestAvalara.addParam("invoiceKey", d.ReturnValue)
				requestAvalara.addParam("newTransaction", True)
				requestAvalara.addParam("deleteInvoice", True)

				mClientInvoice.calculateTaxesAvalara(requestAvalara)
			End If

			' Propagate JournalEntry to the ActivityLog
			If parms("recurTran")("Entity") = "GENJRNL" Then
				Dim drJournalEntry As DataRow
				d.RemoveParameters()
				d.AddParameter("newKey", lNewKey)
				d.AddParameter("companyKey", companyKey)
				' Reads the new journal entry, restricted to this company, so its journal number
				' can fill both the log message and a separate log field, with userKey recorded as
				' the actor.
				Dim sSQL = "SELECT EnteredBy, JournalNumber"
				sSQL &= " FROM tJournalEntry je (nolock)"
				sSQL &= " WHERE je.JournalEntryKey = @newKey"
				sSQL &= " AND je.CompanyKey = @companyKey"
				drJournalEntry = d.ExecuteDataRow(CommandType.Text, sSQL)
				wjdb.LogEvent(userKey, "Journal Entry", lNewKey, "Inserted", 0, "Journal number " & drJournalEntry("JournalNumber") & " was inserted", drJournalEntry("JournalNumber"), "", 0)
			End If
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Generates each selected recurring transaction. A single selection returns NewKey, Entity and
	''' detailed errors, but skips the follow-up steps in generate. Several selections report at
	''' most one summary code.
	''' </summary>
	Function generateMultiple(request As ASObject) As ASObject
		Dim sSQL As String
		Dim selected As Array
		Dim entity As String
		Dim canGenerateAll As Boolean = False
		Dim generateErrors As Boolean = False

		If Not initRequest(request, , False) Then Return response

		selected = parms("selected")
		entity = ""

		' An empty selection returns before any session is loaded or any procedure runs.
		If selected.Length = 0 Then
			Return setResponse()
		End If

		s = New GALTEVIO.Framework.DBSession
		s.Load("user", userKey)

		If selected.Length = 1 Then

			entity = OverrideBlank(selected(0)("Entity"), "")
			If canGenerate(entity) Then

				d.RemoveParameters()
				d.AddParameter("@RecurTranKey", OverrideBlank(selected(0)("RecurTranKey"), 0, ""))
				' Unlike generate, an exception here does not return early, so the return-value
				' check and the Entity field still run afterwards.
				Try
					d.ExecNonQuery("sptRecurTranGenerate")
				Catch ex As Exception
					appendError("The recurring transaction could not be generated updated. " & ex.Message, "row")
				End Try

				If d.ReturnValue < 0 Then
					appendError(d.ReturnValue, "row")
				Else
					data.Add("NewKey", d.ReturnValue)
				End If

				data.Add("Entity", entity)

			Else

				appendError("-10003", "row")

			End If

			Return setResponse()

		Else

			' In batch mode each row is tried on its own, so a failure or a missing right on one
			' row does not stop the rest.
			For i As Int16 = 0 To selected.Length - 1

				entity = OverrideBlank(selected(i)("Entity"), "")
				If canGenerate(entity) Then

					d.RemoveParameters()
					d.AddParameter("@RecurTranKey", OverrideBlank(selected(i)("RecurTranKey"), 0, ""))
					Try
						d.ExecNonQuery("sptRecurTranGenerate")
						If d.ReturnValue < 0 Then
							generateErrors = True
						End If
					Catch ex As Exception
						generateErrors = True
					End Try

				Else

					' canGenerateAll becomes True when any row was skipped for lack of the right.
					canGenerateAll = True

				End If

			Next

			' Generation errors take priority. For example, with three rows where one fails and
			' one lacks the right, only -10001 is reported. With no failures but a skipped row,
			' the code is -10002; otherwise there is no error.
			If generateErrors Then

				appendError("-10001", "row")

			ElseIf canGenerateAll Then

				appendError("-10002", "row")

			End If

			Return setResponse()

		End If

	End Function

	''' <summary>
	''' Loads the user session, which the e-mail builder reads, and runs the automatic generation
	''' pass.
	''' </summary>
	Function generateAutomatic(request As ASObject) As ASObject
		If Not initRequest(request, , False) Then Return response

		s = New GALTEVIO.Framework.DBSession
		s.Load("user", userKey)

		GenerateRecurringTransactions()

		Return setResponse()

	End Function

	''' <summary>
	''' Generates every recurring transaction that the list procedure returns in automatic mode,
	''' with company and user both passed as 0. Each success notifies its recipients, and each
	''' failure code is logged as a message.
	''' </summary>
	Public Sub GenerateRecurringTransactions()


		Dim sSQL As String
		Dim lReturnValue As Long
		Dim vNotifyView As DataView
		Dim drvTransaction As DataRowView
		Dim lRecurTranKey As Long

		LogMessage("Checking for Recurring Transactions", False)

		' Get the recurring transaction for the given company

		Try
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", 0)
			d.AddParameter("@UserKey", 0)
			d.AddParameter("@AutomaticMode", 1)
			Dim vDataView As DataView = d.ExecuteDataView("sptRecurTranGetList")
			' Check for a valid set of records

			If Not d.Populated Then
				' When the list is not populated, the method exits before the notify list is
				' fetched.
				LogMessage("No recurring transactions to generate")
				Exit Sub
			End If

			' Get the needed send e-mail info

			d.RemoveParameters()

			' The notify list is fetched once for all transactions and filtered per transaction
			' below.
			vNotifyView = d.ExecuteDataView("sptRecurTranGetNotifyList")

			' Loop through the set of recurring transactions

			For Each drTran As DataRowView In vDataView

				lRecurTranKey = drTran("RecurTranKey")
				Dim sEntity As String = drTran("Entity")
				Dim sTransactionReference = OverrideNull(drTran("TransactionReference"))

				' Each transaction has its own Try, so a failure is logged and the loop moves on.
				' The outer Try covers only the two listing calls.
				Try
					d.RemoveParameters()
					d.AddParameter("@RecurTranKey", lRecurTranKey)
					d.ExecNonQuery("sptRecurTranGenerate")
					lReturnValue = d.ReturnValue

					' If we generated a new transaction, search for a send email for this recurring transaction
					If lReturnValue > 0 Then

						' The filter is replaced on each success, narrowing the one shared view to
						' the recipients of this key.
						vNotifyView.RowFilter = "RecurTranKey = " & lRecurTranKey
						If vNotifyView.Count > 0 Then
							For Each drNotify As DataRowView In vNotifyView
								Dim lCoKey As Long = OverrideNull(drNotify("CompanyKey"))
								Dim sEmail As String = OverrideNull(drNotify("Email"), "")

								' Only addresses that pass ValidateEMail get a notification.
								If ValidateEMail(sEmail) Then
									SendRecurringTransactionEmail(lCoKey, sEmail, sEntity, lReturnValue)
								End If
							Next
						End If
					Else
						Dim sTranType As String
						' Codes are grouped by entity: -1xxx vendor invoice, -2xxx client invoice,
						' -3xxx payment, -4xxx receipt, -5xxx journal entry. A return of 0 logs
						' nothing, and any other unlisted value logs a generic message.
						Select Case lReturnValue
							Case -5010
								sTranType = "An unexpected error occurred for journal entry " & sTransactionReference
							Case -4010
								sTranType = "An unexpected error occurred for receipt " & sTransactionReference
							Case -4001
								sTranType = "The receipt " & sTransactionReference & " has been applied to vendor invoices"
							Case -3010
								sTranType = "An unexpected error occurred for payment " & sTransactionReference
							Case -3001
								sTranType = "The payment " & sTransactionReference & " has been applied to vendor invoices"
							Case -2015
								sTranType = "The project for the client invoice " & sTransactionReference & " is closed"
							Case -2010
								sTranType = "An unexpected error occurred for client invoice " & sTransactionReference
							Case -2002
								sTranType = "An error occurred  while generating a transaction number for " & sTransactionReference
							Case -2001
								sTranType = "The client invoice " & sTransactionReference & " is linked to a detailed transactions"
							Case -1010
								sTranType = "An unexpected error occurred for vendor invoice " & sTransactionReference
							Case -1001
								sTranType = "The vendor invoice " & sTransactionReference & " is linked to a PO"
							Case 0
								sTranType = ""
							Case Else
								sTranType = "An unexpected error occurred for " & sTransactionReference
						End Select
						If Len(sTranType) > 0 Then LogMessage(sTranType)
					End If
				Catch ex As Exception
					LogMessage(ex.Message, True)
				End Try
			Next

		Catch ex As Exception
			LogMessage(ex.Message, True)
		End Try

	End Sub

	''' <summary>
	''' Looks up the generated transaction and builds a subject and a body for its entity. An entity
	''' outside the five cases leaves the body empty, and nothing is built when the lookup returns
	''' no rows.
	''' </summary>
	Private Sub SendRecurringTransactionEmail(ByVal lCompanyKey As Long, ByVal sEmail As String, ByVal sEntity As String, ByVal lEntityKey As Long)
		Dim vTransactionView As DataView
		Dim sText As String
		Dim sSubject As String
		Dim dAmount As Double
		' s.Culture supplies the decimal-places argument passed to FormatNumber, so s must already
		' be loaded.
		Dim iCurrencySymbolPrecision As Long = s.Culture

		' Get the details for the transaction

		d.RemoveParameters()
		d.AddParameter("@Entity", sEntity)
		d.AddParameter("@EntityKey", lEntityKey)
		vTransactionView = d.ExecuteDataView("sptRecurTranGetNotifyInfo")

		If d.Populated Then
			sSubject = "The following transaction has been created from a recurring transaction"

			Select Case sEntity
				Case "INVOICE"
					sText = vbCrLf
					sText = sText & "The following client invoice has been generated" & vbCrLf
					sText = sText & "Invoice #: " & OverrideNull(vTransactionView(0)("InvoiceNumber")) & vbCrLf
					sText = sText & "Client: " & OverrideNull(vTransactionView(0)("ClientName")) & vbCrLf
					' A null amount comes through OverrideNull as 0, so it prints as zero.
					dAmount = OverrideNull(vTransactionView(0)("BilledAmount"), 0, 2)
					sText = sText & "Billed Amount: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
				Case "VOUCHER"
					sText = vbCrLf
					sText = sText & "The following vendor invoice has been generated" & vbCrLf
					sText = sText & "Invoice #: " & OverrideNull(vTransactionView(0)("InvoiceNumber")) & vbCrLf
					sText = sText & "Vendor: " & OverrideNull(vTransactionView(0)("VendorName")) & vbCrLf
					dAmount = OverrideNull(vTransactionView(0)("VoucherTotal"), 0, 2)
					sText = sText & "Amount: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
				Case "GENJRNL"
					sText = vbCrLf
					sText = sText & "The following journal entry has been generated" & vbCrLf
					sText = sText & "Journal #: " & OverrideNull(vTransactionView(0)("JournalNumber")) & vbCrLf
					' Journal entries show both their debit total and their credit total.
					dAmount = OverrideNull(vTransactionView(0)("DebitTotal"), 0, 2)
					sText = sText & "Debits: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
					dAmount = OverrideNull(vTransactionView(0)("CreditTotal"), 0, 2)
					sText = sText & "Credits: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
				Case "PAYMENT"
					sText = vbCrLf
					sText = sText & "The following payment has been generated" & vbCrLf
					sText = sText & "Vendor: " & OverrideNull(vTransactionView(0)("VendorName")) & vbCrLf
					dAmount = OverrideNull(vTransactionView(0)("PaymentAmount"), 0, 2)
					sText = sText & "Payment Amount: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
				Case "RECEIPT"
					sText = vbCrLf
					sText = sText & "The following receipt has been generated" & vbCrLf
					sText = sText & "Reference #: " & OverrideNull(vTransactionView(0)("ReferenceNumber")) & vbCrLf
					sText = sText & "Client: " & OverrideNull(vTransactionView(0)("ClientName")) & vbCrLf
					dAmount = OverrideNull(vTransactionView(0)("CheckAmount"), 0, 2)
					sText = sText & "Check Amount: " & FormatNumber(dAmount, iCurrencySymbolPrecision, 2) & vbCrLf
			End Select
		End If
	End Sub

	''' <summary>
	''' Receives progress, failure and exception messages from GenerateRecurringTransactions, with
	''' ForceWrite set to True for caught exceptions.
	''' </summary>
	Private Sub LogMessage(ByVal ms As String, Optional ByVal ForceWrite As Boolean = False)
	End Sub

#End Region

End Class
End Namespace
