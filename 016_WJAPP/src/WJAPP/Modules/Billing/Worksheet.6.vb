' Billing worksheet remote services that apply a chosen action to selected transactions, or add
' transactions to a billing. processTransactionDetail writes each selected transaction into the
' session temp table #tProcBillingKeys and runs a transfer or general worksheet stored procedure.
' After the procedure it reads that table back and hands the rows to logTransactions, which writes
' event log entries. It then optionally runs a transfer fix and flags the billing for a tax
' recalculation. addTransactions writes rows into #tBillingDetail in the same way and then calls
' spBillingAddItems. Both methods turn off AutoCloseConnection before creating their temp table,
' so the table stays on one open session until the procedure runs.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
	Partial Public Class Worksheet
		Inherits RemoteObjectHandler

#Region " Billing Worksheet services"

		''' <summary>
		''' Applies the action in actionID to every transaction in parms("transactions"), using the
		''' billing, dates, percentage and target project in parms("transactionOptions"). Failures
		''' are collected through appendError and returned by the final setResponse.
		''' </summary>
		Public Function processTransactionDetail(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			' A blank actionID becomes -1, which matches no action code, so such a request takes
			' the general procedure path.
			Dim actionID As Integer = CInt(u.OverrideBlank(parms("actionID"), -1, ""))
			Dim detailInfo As ASObject = parms("transactionOptions")
			Dim tranList = parms("transactions")
			Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

			' The caller needs one of the listed rights on the billing; a blank BillingKey is
			' checked as key 0.
			If Not checkAccess("tBilling", u.OverrideBlank(detailInfo("BillingKey"), 0, ""), "billingedittran,billingtransfertran") Then Return setResponseAccessDenied()

			Dim transDataTable As DataTable
			Dim thisTable As String = ""
			Dim thisEntityKey As Long = 0

			' SQL Server drops a local #temp table when its session closes, so the connection must
			' stay open across the create, the inserts, the procedure call and the read-back.
			d.AutoCloseConnection = False
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "create table #tProcBillingKeys (Entity varchar(50), EntityKey varchar(50), Action int, BillingDetailKey int null, ErrorNumber int null, ActualRate money null) ", True)
			' Leaves the staging table empty before this request's rows go in.
			d.ExecNonQuery(CommandType.Text, "truncate table #tProcBillingKeys", True)

			For Each transaction As ASObject In tranList

				' The Type is matched case-insensitively. An unknown type records error -2 but
				' does not leave the loop. thisTable keeps the previous row's value, or "" on the
				' first row, and the row is still inserted.
				Select Case transaction("Type").ToString.ToUpper
					Case "LABOR"
						thisTable = "tTime"
					Case "MISCCOST"
						thisTable = "tMiscCost"
					Case "EXPRPT"
						thisTable = "tExpenseReceipt"
					Case "VOUCHER"
						thisTable = "tVoucherDetail"
					Case "ORDER"
						thisTable = "tPurchaseOrderDetail"
					Case Else
						appendError("-2", "row")
						setResponse()
				End Select
				thisEntityKey = transaction("TaskKey")

				' TranKey goes in as a literal with single quotes doubled. Values are positional:
				' Action gets actionID, BillingDetailKey 0, ErrorNumber 1 and ActualRate 0.
				d.ExecNonQuery(CommandType.Text, "insert #tProcBillingKeys values ('" & thisTable & "','" & Replace(u.OverrideBlank(transaction("TranKey")), "'", "''") & "'," & actionID & ", 0, 1, 0)", True)

			Next
			' VB And does not short-circuit, so hasRight is always evaluated. Action 5 without the
			' right falls to the general procedure below.
			If actionID = 5 And hasRight("billingedittran,billingtransfertran") Then


				d.AddParameter("@BillingKey", u.DBValue(detailInfo("BillingKey")))
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@ToProjectKey", u.DBValue(detailInfo("ToProjectKey")))
				d.AddParameter("@ToTaskKey", u.DBValue(detailInfo("ToTaskKey"), 0))
				d.AddParameter("@TransferDate", SqlDbType.SmallDateTime, 16, u.DBValue(detailInfo("TransferDate")))
				' Left trims the comment to 2000 characters.
				d.AddParameter("@EditComments", Left(detailInfo("WorksheetComment"), 2000))

				d.ExecNonQuery("spBillingProcessWorksheetTransfer")

				' A negative return value is mapped to a message. The codes differ from the
				' general procedure's codes.
				If d.ReturnValue < 0 Then

					Dim thisError As String = ""
					Select Case d.ReturnValue
						Case -1
							thisError = "This project no longer accept any time entries."
						Case -2
							thisError = "This project no longer accept any expenses."
						Case -3
							' FormatTransferErrors supplies the detailed text; if it returns an
							' empty string, a generic message is used.
							thisError = FormatTransferErrors()
							If thisError.Length = 0 Then thisError = "Some transactions could not be transferred."
						Case -4
							thisError = "There are time entries selected that have been transferred and cannot be processed."
						Case Else
							' An unmapped code is offset by 400, so -6 is reported as the text
							' "-406".
							thisError = CStr(d.ReturnValue - 400)
					End Select

					appendError(thisError, "row")

				Else


					' Only a successful call reads the staged rows back for logging.
					transDataTable = d.ExecuteDataTable(CommandType.Text, "SELECT * from #tProcBillingKeys")

					logTransactions(detailInfo, transDataTable)

				End If

			Else


				d.AddParameter("@BillingKey", u.DBValue(detailInfo("BillingKey")))
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@WriteOffReasonKey", u.DBValue(detailInfo("WriteOffReasonKey")))
				' BillAt is a percentage, so 75 becomes 0.75. It is sent as a decimal with
				' precision 15 and scale 8.
				d.AddParameter("@BillPercentage", SqlDbType.Decimal, ParameterDirection.Input, 16, CDbl(detailInfo("BillAt") / 100.0), 15, 8)
				' Action 5 reaching this path, for example without the transfer right, posts on
				' TransferDate instead of PostingDate.
				If actionID = 5 Then
					d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(detailInfo("TransferDate")))
				Else
					d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(detailInfo("PostingDate")))
				End If
				d.AddParameter("@ToProjectKey", u.DBValue(detailInfo("ToProjectKey")))
				d.AddParameter("@ToTaskKey", u.DBValue(detailInfo("ToTaskKey"), 0))
				d.AddParameter("@EditComments", Left(detailInfo("WorksheetComment"), 2000))

				d.ExecNonQuery("spBillingProcessWorksheet")

				If d.ReturnValue < 0 Then


					Dim thisError As String = ""

					' Here -4 means billed and posted out of WIP, while in the transfer branch it
					' means already-transferred time entries.
					Select Case d.ReturnValue
						Case -1
							thisError = "This project no longer accept any time entries."
						Case -2
							thisError = "This project no longer accept any expenses."
						Case -3
							thisError = "A project to transfer to is non billable and some transactions are in WIP."
						Case -4
							thisError = "Some transactions are marked as billed and posted out of WIP."
						Case -5
							thisError = "Some transactions are written off."
						Case -6
							thisError = "The new project has a different currency."
						Case -7
							thisError = "There are time entries selected that have been transferred and cannot be processed."
						Case Else
							' For example, -9 is reported as "-409".
							thisError = CStr(d.ReturnValue - 400)
					End Select


					appendError(thisError, "row")

				Else

					transDataTable = d.ExecuteDataTable(CommandType.Text, "SELECT * from #tProcBillingKeys")

					logTransactions(detailInfo, transDataTable)

				End If
			End If

			' This runs whether or not the procedure above returned an error. RemoveParameters
			' clears the worksheet parameters that are still attached.
			If actionID = 5 And hasRight("billingedittran,billingtransfertran") And projectKey > 0 Then
				d.RemoveParameters()
				d.AddParameter("@ProjectKey", projectKey)
				d.ExecNonQuery(CommandType.StoredProcedure, "spProcessTranTransferFix", True)

			End If


			' check whether the billing must be flagged for a tax recalculation
			Dim thisAvalaraEnabled As Long
			' A blank preference counts as 0 (disabled). The auto-calculate preference is read
			' only when this one is nonzero.
			thisAvalaraEnabled = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
			Dim thisDisableAutoCalc As Boolean = False
			If thisAvalaraEnabled <> 0 Then
				thisDisableAutoCalc = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
			End If
			' The Avalara dirty flag is set even when errors were appended earlier.
			If thisDisableAutoCalc Then
				d.RemoveParameters()
				d.AddParameter("@BillingKey", u.DBValue(detailInfo("BillingKey")))
				d.AddParameter("@AvalaraDirty", 1L)
				d.ExecNonQuery("sptBillingUpdateAvalaraDirty")
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Writes event log entries for each staged row: one per row, plus a second entry for a
		''' transferred time entry. Several values are declared outside the loop and carry over
		''' between rows. These are comments, the labels and thisProjectKey.
		''' </summary>
		Private Sub logTransactions(ByVal worksheet As ASObject, ByVal dt As DataTable)

			Dim worksheetLabel As String = String.Empty
			Dim transferLabel As String = String.Empty
			' comments is never reset, so each time row adds its TimeKey. The second time row's
			' entry lists both keys.
			Dim comments As String = "Billing Worksheet ID:" & u.OverrideBlank(worksheet("BillingID"), String.Empty)
			Dim thisProjectKey As Long = u.OverrideBlank(worksheet("ProjectKey"), 0L, "")
			Dim secondaryProjectKey As Long
			Dim thisCampaignKey As Long = u.OverrideBlank(worksheet("CampaignKey"), 0L, "")

			For Each row As DataRow In dt.Rows
				Dim transactionInfo As String = String.Empty
				Dim transactionLabel As String = String.Empty
				Dim invoiceLabel As String = String.Empty
				Dim thisEntityKey As Long = 0

				' Time and expense rows are looked up so the entry is logged against the parent
				' time sheet or expense envelope. Misc cost rows use their own key.
				Select Case row("Entity")
					Case "tTime"
						comments &= " TimeKey:" & row("EntityKey").ToString
						d.RemoveParameters()
						d.AddParameter("@TimeKey", row("EntityKey"))
						Dim timeInfo As DataRow = d.ExecuteDataRow("sptTimeGet")
						thisEntityKey = u.OverrideNull(timeInfo("TimeSheetKey"), 0L)
						transactionInfo = "Time Sheet"
					Case "tMiscCost"
						transactionInfo = "Misc Cost"
						thisEntityKey = u.OverrideNull(row("EntityKey"), 0L)
					Case "tExpenseReceipt"

						d.RemoveParameters()
						d.AddParameter("@ExpenseReceiptKey", row("EntityKey"))
						Dim expInfo As DataRow = d.ExecuteDataRow("sptExpenseReceiptGet")
						thisEntityKey = u.OverrideNull(expInfo("ExpenseEnvelopeKey"), 0L)
						transactionInfo = "Expense Report"

					' The voucher detail gives the voucher key, and the voucher then gives the
					' invoice number. A positive CCEntryKey marks a credit card charge. If no
					' voucher row comes back, transactionInfo stays empty.
					Case "tVoucherDetail"
						d.RemoveParameters()
						d.AddParameter("@VoucherDetailKey", row("EntityKey"))
						Dim vdInfo As DataRow = d.ExecuteDataRow("sptVoucherDetailGet")
						thisEntityKey = u.OverrideNull(vdInfo("VoucherKey"), 0L)

						d.RemoveParameters()
						d.AddParameter("@VoucherKey", thisEntityKey)
						Dim vInfo As DataRow = d.ExecuteDataRow("sptVoucherGet")
						If vInfo IsNot Nothing Then
							If u.OverrideNull(vInfo("CCEntryKey"), 0L) > 0 Then
								transactionInfo = "Credit Card Charge"
								invoiceLabel = "Credit Card Charge: " & vInfo("InvoiceNumber")
							Else
								transactionInfo = "Vendor Invoice"
								invoiceLabel = "Vendor Invoice: " & vInfo("InvoiceNumber")
							End If
						End If

					Case "tPurchaseOrderDetail"
						d.RemoveParameters()
						d.AddParameter("@PurchaseOrderDetailKey", row("EntityKey"))
						Dim podInfo As DataRow = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
						thisEntityKey = u.OverrideNull(podInfo("PurchaseOrderKey"), 0L)
						transactionInfo = "Purchase Order"
				End Select

				' Action codes 0 to 7 set the labels. An unmatched code leaves the labels from the
				' previous row in place.
				Select Case u.OverrideBlank(row("Action"), 0L, "")
					Case 0
						worksheetLabel = "Write Off"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Written Off"
						If worksheet("WorksheetComment") <> "" Then
							transferLabel &= " for " & worksheet("WorksheetComment")
						End If
					Case 1
						worksheetLabel = "Process Bill"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Processed Bill"
					Case 2
						worksheetLabel = "Mark as Billed"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Mark as Billed"
					Case 3
						worksheetLabel = "Mark as On Hold"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Mark on Hold"
					Case 4
						worksheetLabel = "Mark on Hold as Billable"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Mark on Hold as Billable"
					Case 5
						worksheetLabel = "Transfer Costs"
						If transactionInfo <> "Time Sheet" Then
							transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Transferred to Project " & worksheet("ToProjectNumber")
							' After a non-time transfer, thisProjectKey stays on the target
							' project for every later row.
							thisProjectKey = u.OverrideNull(worksheet("ToProjectKey"), 0L)
							If u.OverrideBlank(worksheet("ToTaskID"), "") <> "" Then
								transferLabel &= " TaskID " & worksheet("ToTaskID")
							End If
							transferLabel &= " comments: " & worksheet("WorksheetComment")
						Else


							' A transferred time entry reads its source row and then the row it
							' was transferred to. thisEntityKey ends as the destination's time
							' sheet key, so both log entries use it.
							d.RemoveParameters()
							d.AddParameter("TimeKey", row("EntityKey"))
							Dim transfer As DataRow = d.ExecuteDataRow("sptTimeGetDetails")
							thisEntityKey = transfer("TimeSheetKey")
							transferLabel = transfer("TransferComment")

							d.RemoveParameters()
							d.AddParameter("TimeKey", transfer("TransferToKey"))
							Dim transferTo As DataRow = d.ExecuteDataRow("sptTimeGetDetails")
							thisEntityKey = transferTo("TimeSheetKey")
							' secondaryProjectKey and the destination's TransferComment feed the
							' second log entry under the destination project.
							secondaryProjectKey = transferTo("ProjectKey")
							transactionLabel = transferTo("TransferComment")
						End If
					Case 6
						worksheetLabel = "Remove"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was Removed"
					Case 7
						worksheetLabel = "Do not Bill"
						transferLabel = u.OverrideBlank(invoiceLabel, transactionInfo) & " was set to Do Not Bill"

				End Select

				f.LogEvent(userKey, transactionInfo, thisEntityKey, worksheetLabel, thisProjectKey, transferLabel, comments, "", thisCampaignKey)
				' transactionLabel is reset per row and set only by time transfers, so only those
				' rows get a second entry.
				If transactionLabel.Length > 0 Then
					f.LogEvent(userKey, transactionInfo, thisEntityKey, worksheetLabel, secondaryProjectKey, transactionLabel, comments, "", thisCampaignKey)
				End If

			Next

		End Sub

        ''' <summary>
        ''' Writes each transaction to #tBillingDetail with only the billing key, entity and key
        ''' columns filled, then calls spBillingAddItems.
        ''' </summary>
        Public Function addTransactions(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim tranList = parms("transactions")
            Dim billingWorksheet As ASObject = parms("billingWorksheet")
            Dim billingKey As Long = u.OverrideBlank(billingWorksheet("BillingKey"), 0L, "")
            ' Read from WorksheetComments and trimmed to 2000 characters before being passed as
            ' @EditComments.
            Dim editComments As String = u.OverrideBlank(billingWorksheet("WorksheetComments"))

            If Not checkAccess("tBilling", u.OverrideBlank(billingWorksheet("BillingKey"), 0, ""), "billingaddtran") Then Return setResponseAccessDenied()

            Dim createTable As String = ""
            Dim thisTable As String = ""
            Dim thisEntityKey As String = ""
            Dim thisEntityGuid As String = ""


            'create temp working tables.
            createTable = "CREATE TABLE #tBillingDetail ("
            createTable += "BillingKey int NULL,"
            createTable += "Entity varchar(50) NULL,"
            createTable += "EntityKey int NULL,"
            createTable += "EntityGuid uniqueidentifier NULL,"
            createTable += "Action smallint NULL,"
            createTable += "Quantity decimal(24,4) NULL,"
            createTable += "Rate money NULL,"
            createTable += "Total money NULL,"
            createTable += "Comments varchar(2000) NULL,"
            createTable += "ServiceKey int NULL,"
            createTable += "RateLevel int NULL,"
            createTable += "WriteOffReasonKey int NULL,"
            createTable += "TransferProjectKey int NULL,"
            createTable += "TransferTaskKey int NULL,"
            createTable += "FFPercentage decimal(24,4) NULL,"
            createTable += "FFAmount money NULL,"
            createTable += "FFTaxable1 money NULL,"
            createTable += "FFTaxable2 money NULL,"
            createTable += "AsOfDate smalldatetime NULL)"


            d.RemoveParameters()
            ' Keeps the session open so #tBillingDetail survives until spBillingAddItems runs.
            d.AutoCloseConnection = False
            d.ExecNonQuery(CommandType.Text, createTable, True)

            For Each row As ASObject In tranList


                ' Labor rows are identified by a GUID in EntityGuid; every other type uses the
                ' integer EntityKey. An unknown type reuses the previous row's values.
                Select Case row("Type").ToString.ToUpper
                    Case "LABOR"
                        thisTable = "'tTime'"
                        thisEntityKey = "NULL"
                        ' The values are embedded as SQL literals with single quotes doubled; NULL
                        ' stays unquoted so it is stored as a null.
                        thisEntityGuid = "'" & Replace(CStr(row("TranKey")), "'", "''") & "'"
                    Case "MISCCOST"
                        thisTable = "'tMiscCost'"
                        thisEntityKey = "'" & Replace(CStr(row("TranKey")), "'", "''") & "'"
                        thisEntityGuid = "NULL"
                    Case "EXPRPT"
                        thisTable = "'tExpenseReceipt'"
                        thisEntityKey = "'" & Replace(CStr(row("TranKey")), "'", "''") & "'"
                        thisEntityGuid = "NULL"
                    Case "VOUCHER"
                        thisTable = "'tVoucherDetail'"
                        thisEntityKey = "'" & Replace(CStr(row("TranKey")), "'", "''") & "'"
                        thisEntityGuid = "NULL"
                    Case "ORDER"
                        thisTable = "'tPurchaseOrderDetail'"
                        thisEntityKey = "'" & Replace(CStr(row("TranKey")), "'", "''") & "'"
                        thisEntityGuid = "NULL"
                End Select

                d.ExecNonQuery(CommandType.Text, "INSERT INTO #tBillingDetail (BillingKey, Entity, EntityKey, EntityGuid) VALUES(" & billingKey.ToString & ", " & thisTable & ", " & thisEntityKey & "," & thisEntityGuid & ")", True)

            Next

            'now leverage the normal processing.
            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@EditComments", Left(editComments, 2000))
            d.ExecNonQuery("spBillingAddItems")
            ' Only a return value of exactly 1 is success. Any other value, including 0, becomes
            ' the error text.
            If d.ReturnValue <> 1 Then
                appendError(CStr(d.ReturnValue), "row")
            End If

            Return setResponse()

        End Function


#End Region

    End Class

End Namespace
