' Stages an edited client invoice into SQL Server temporary tables so that later steps can apply
' the edit. The invoice's lines, labor and expense transactions, line taxes, applications,
' advance-bill taxes, splits and transaction-level taxes are written there. It reads the in-memory
' collections and the invoice record held by the ClientInvoice class, then pushes each row through
' the shared oDB helper, using either a stored procedure or an inline insert. Every row clears the
' helper's parameters before adding its own. The first failed insert records an error and returns
' False, so the remaining groups are not written.
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Validation
Imports GALTEVIO.Framework.Xml
Imports System.Web.UI.WebControls
Imports WJRpt
Imports System.Web
Imports System.Web.UI
Imports System.Data.SqlClient
Imports nsoftware.InEBank
Imports System.Data
Imports GALTEVIO.Framework.Server

Namespace Billing

	Partial Public Class ClientInvoice
		Inherits TransactionEntryBase
		Implements IValidation


		''' <summary>
		''' Returns True only after every collection has been written in order: lines, labor and
		''' expense transactions (conditional), line taxes, prepayments, credits, advance bills,
		''' advance-bill taxes, splits, then transaction-level taxes (conditional). Because the
		''' inline inserts target #-prefixed tables, which SQL Server keeps per session, they must
		''' run on the same connection that created those tables. On failure, rows inserted by
		''' earlier iterations are not removed here.
		''' </summary>
		Private Function updateDataFillTables() As Boolean

			' Rebuilt from scratch in every iteration that uses inline SQL, so text from a
			' previous group never carries over.
			Dim sQuery As String = ""
			Dim lineItem As Object
			' Never reassigned, so every line row is sent with an empty @Action.
			Dim sAction As String = ""
			Dim laborItem As Object
			Dim expenseItem As Object
			Dim taxItem As Object
			Dim prepaymentItem As Object
			Dim creditItem As Object
			Dim advbillItem As Object
			Dim advbilltaxItem As Object
			Dim splitItem As Object
			Dim invoiceTaxItem As Object
			' Held as Long, and only its sign is tested below to decide whether transaction-level
			' taxes are staged.
			Dim parentlKey As Long
			' Parsed from each labor row's TimeKey text so it can be bound as a UniqueIdentifier
			' parameter.
			Dim laborTimeKey As System.Guid

			' Update the #tInvoiceLineTemp table
			For Each lineItem In lines
				' The helper keeps parameters between calls, so they must be cleared here, or a
				' row would carry the previous row's values.
				oDB.RemoveParameters(False)
				' Blank keys become 0 here. Unlike the foreign keys below, the value is not
				' wrapped in DBValue.
				oDB.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(lineItem("InvoiceLineKey"), 0, ""), 0, 0)
				' Foreign keys are wrapped in DBValue with a 0 default, so a blank key is not sent
				' as-is. Compare InvoiceLineKey above, which is passed straight through.
				oDB.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("ProjectKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("TaskKey"), 0, ""), 0), 0, 0)
				' A blank LineType defaults to 2, while BillFrom defaults to 1 and Quantity to 1.
				' A sparse row therefore still arrives with these non-zero defaults.
				oDB.AddParameter("@LineType", SqlDbType.SmallInt, 16, OverrideBlank(lineItem("LineType"), 2, ""), 0, 0)
				oDB.AddParameter("@LineSubject", SqlDbType.VarChar, 100, DBValue(lineItem("LineSubject")), 0, 0)
				' The Text parameter's size is the length of the same blank-defaulted description.
				' For example, "Design fee" gives size 10, and a blank description gives size 0.
				oDB.AddParameter("@LineDescription", SqlDbType.Text, Len(OverrideBlank(lineItem("LineDescription"), "")), DBValue(OverrideBlank(lineItem("LineDescription"), "")), 0, 0)
				oDB.AddParameter("@BillFrom", SqlDbType.SmallInt, 16, OverrideBlank(lineItem("BillFrom"), 1, ""), 0, 0)
				oDB.AddParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, OverrideBlank(lineItem("PostSalesUsingDetail"), 0, ""), 0, 0)
				' Quantity and UnitAmount are passed with a trailing 4 to OverrideBlank, while
				' TotalAmount and the tax amounts use 2.
				oDB.AddParameter("@Quantity", SqlDbType.Decimal, 16, OverrideBlank(lineItem("Quantity"), 1, "", 4), 0, 0)
				oDB.AddParameter("@UnitAmount", SqlDbType.Money, 16, OverrideBlank(lineItem("UnitAmount"), 0, "", 4), 0, 0)
				oDB.AddParameter("@TotalAmount", SqlDbType.Money, 16, OverrideBlank(lineItem("TotalAmount"), 0, "", 2), 0, 0)
				oDB.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("SalesAccountKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("ClassKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@LineLevel", SqlDbType.Int, 16, OverrideBlank(lineItem("LineLevel"), 0, ""), 0, 0)
				oDB.AddParameter("@DisplayOrder", SqlDbType.Int, 16, OverrideBlank(lineItem("DisplayOrder"), 1, ""), 0, 0)
				oDB.AddParameter("@InvoiceOrder", SqlDbType.Int, 16, OverrideBlank(lineItem("InvoiceOrder"), 1, ""), 0, 0)
				oDB.AddParameter("@ParentLineKey", SqlDbType.Int, 16, OverrideBlank(lineItem("ParentLineKey"), 0, ""), 0, 0)
				oDB.AddParameter("@Taxable", SqlDbType.TinyInt, 16, OverrideBlank(lineItem("Taxable"), 0, ""), 0, 0)
				oDB.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, OverrideBlank(lineItem("Taxable2"), 0, ""), 0, 0)
				oDB.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("WorkTypeKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@Entity", SqlDbType.VarChar, 100, DBValue(lineItem("Entity")), 0, 0)
				' The key bound to @EntityKey depends on the entity name. For "tItem" it comes
				' from ItemKey, for "tService" from ServiceKey, and for any other entity,
				' including a blank one, from the row's own EntityKey.
				Select Case OverrideBlank(lineItem("Entity"), "")
					Case "tItem"
						oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("ItemKey"), 0, ""), 0), 0, 0)
					Case "tService"
						oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("ServiceKey"), 0, ""), 0), 0, 0)
					Case Else
						oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("EntityKey"), 0, ""), 0), 0, 0)
				End Select
				oDB.AddParameter("@RetainerKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("RetainerKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@EstimateKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("EstimateKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("OfficeKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(OverrideBlank(lineItem("DepartmentKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OverrideBlank(lineItem("SalesTaxAmount"), 0, "", 2), 0, 0)
				oDB.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, OverrideBlank(lineItem("SalesTax1Amount"), 0, "", 2), 0, 0)
				oDB.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, OverrideBlank(lineItem("SalesTax2Amount"), 0, "", 2), 0, 0)
				' These three fields go through DBValue without OverrideBlank, unlike the keys
				' above.
				oDB.AddParameter("@DisplayOption", SqlDbType.SmallInt, 16, DBValue(lineItem("DisplayOption"), 0), 0, 0)
				oDB.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, DBValue(lineItem("CampaignSegmentKey"), 0), 0, 0)
				oDB.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, DBValue(lineItem("TargetGLCompanyKey"), 0), 0, 0)
				oDB.AddParameter("@Action", SqlDbType.VarChar, 50, sAction, 0, 0)
				' A failure on any line stops the whole method. Lines already staged stay in
				' #tInvoiceLineTemp.
				Try
					oDB.ExecNonQuery("sptInvoiceLineTempInsert")
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting into #tInvoiceLineTemp", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try

			Next

			' Only need these tables if the posting date was updated and the transactions were regenerated in the rebuild step or if the invoice was edited so we need to update the existing transactions
			If OverrideBlank(invoice("TransactionsUpdated"), 0, "") = 1 Or OverrideBlank(invoice("PostingDateUpdated"), 0, "") = 1 Then

				' Update the #transaction table with Labor
				' **** One new row for each detail line that has time, then 
				' Call sptInvoiceLineTempTransactionsInsert to insert the lines into  tInvoiceLine, tInvoiceLineTemp and #tInvoiceLineTemp

				For Each laborItem In laborDetails

					' A labor row's identity is its time GUID, so @EntityKey is fixed at 0 for
					' labor below.
					laborTimeKey = cGUID(OverrideBlank(laborItem("TimeKey"), ""))

					'Type & Entity need to be: Labor & tTime 
					oDB.RemoveParameters(False)
					' Labor rows carry hours and rate but send AmountBilled as 0. Expense rows do
					' the reverse, so the procedure sees a single shape for both kinds.
					oDB.AddParameter("@Entity", SqlDbType.VarChar, 200, "tTime", 0, 0)
					oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, 0, 0, 0)
					oDB.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, 16, laborTimeKey, 0, 0)
					oDB.AddParameterDec("@BilledHours", OverrideBlank(laborItem("BilledHours"), 0, "", 4))
					oDB.AddParameterDec("@BilledRate", OverrideBlank(laborItem("BilledRate"), 0, "", 4))
					oDB.AddParameterDec("@AmountBilled", 0)
					oDB.AddParameter("@BilledService", SqlDbType.Int, 16, DBValue(OverrideBlank(laborItem("BilledService"), 0, ""), 0), 0, 0)
					oDB.AddParameter("@BilledItem", SqlDbType.Int, 16, 0, 0, 0)
					oDB.AddParameter("@BillingComments", SqlDbType.VarChar, 2000, DBValue(laborItem("BillingComments")), 0, 0)
					' Both the current and the new line key receive the same value, so the row
					' stays attached to its existing invoice line.
					oDB.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(laborItem("InvoiceLineKey"), 0, ""), 0, 0)
					oDB.AddParameter("@NewInvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(laborItem("InvoiceLineKey"), 0, ""), 0, 0)

					Try
						' Uses the overload that takes an explicit command type, unlike the line
						' loop above, which passes only the procedure name.
						oDB.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceLineTempTransactionsInsert", True)
					Catch ex As Exception
						appendError("The invoice could not be updated, error inserting labor into #transaction", "row", "", "")
						updateDataFillTables = False
						Exit Function
					End Try
				Next

				' Update the #transaction table with Expenses
				' One new row for each detail line that has amount billed, then 
				' Call sptInvoiceLineTempTransactionsInsert to insert the lines into  tInvoiceLine, tInvoiceLineTemp and #tInvoiceLineTemp
				For Each expenseItem In expenseDetails

					' The short type code selects the source table name. For example, "VO" maps to
					' tVoucherDetail, and any code not listed maps to an empty entity name.
					Dim sType As String = OverrideBlank(expenseItem("Type"), "")
					Dim sEntityType As String
					Select Case sType
						Case "PO"
							sEntityType = "tPurchaseOrderDetail"
						Case "VO"
							sEntityType = "tVoucherDetail"
						Case "MC"
							sEntityType = "tMiscCost"
						Case "ER"
							sEntityType = "tExpenseReceipt"
						Case Else
							sEntityType = ""
					End Select

					oDB.RemoveParameters(False)
					oDB.AddParameter("@Entity", SqlDbType.VarChar, 200, sEntityType, 0, 0)
					' The expense's own key comes from KeyFld and is paired with the entity name
					' chosen above.
					oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(expenseItem("KeyFld"), 0, ""), 0, 0)
					' Expenses have no time entry, so the GUID parameter is sent as a database
					' null rather than an empty GUID.
					oDB.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, 16, DBNull.Value, 0, 0)
					oDB.AddParameterDec("@BilledHours", 0)
					oDB.AddParameterDec("@BilledRate", 0)
					' Only the amount is meaningful for expenses. Hours, rate and service are
					' zeroed.
					oDB.AddParameterDec("@AmountBilled", OverrideBlank(expenseItem("AmountBilled"), 0, "", 2))
					oDB.AddParameter("@BilledService", SqlDbType.Int, 16, 0, 0, 0)
					oDB.AddParameter("@BilledItem", SqlDbType.Int, 16, DBValue(OverrideBlank(expenseItem("BilledItem"), 0, ""), 0), 0, 0)
					oDB.AddParameter("@BillingComments", SqlDbType.VarChar, 2000, DBValue(expenseItem("BillingComments")), 0, 0)
					oDB.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(expenseItem("InvoiceLineKey"), 0, ""), 0, 0)
					' As with labor, the existing line key is also sent as the new line key.
					oDB.AddParameter("@NewInvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(expenseItem("InvoiceLineKey"), 0, ""), 0, 0)

					Try
						oDB.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceLineTempTransactionsInsert", True)
					Catch ex As Exception
						appendError("The invoice could not be updated, error inserting expense into #transaction", "row", "", "")
						updateDataFillTables = False
						Exit Function
					End Try

				Next

			End If

			' Insert the Line-level taxes into the #tInvoiceLineTax table
			For Each taxItem In invoicelinetaxes
				' Each line tax is staged with the fixed action 'update' and UpdateFlag 0,
				' whatever its values.
				sQuery = "insert #tInvoiceLineTax (SalesTaxKey, SalesTaxAmount, InvoiceLineKey, NewInvoiceLineKey, Action, UpdateFlag)"
				sQuery = sQuery & " values (@SalesTaxKey, @SalesTaxAmount, @InvoiceLineKey, @NewInvoiceLineKey, 'update', 0)"
				oDB.RemoveParameters(False)
				oDB.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, OverrideBlank(taxItem("SalesTaxKey"), 0, ""), 0, 0)
				' The tax amount keeps the trailing 4, unlike the 2 used for the line's own tax
				' amounts.
				oDB.AddParameterDec("@SalesTaxAmount", OverrideBlank(taxItem("SalesTaxAmount"), 0, "", 4))
				oDB.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(taxItem("InvoiceLineKey"), 0, ""), 0, 0)
				' The old and new line keys match, so the tax stays tied to the same invoice line.
				oDB.AddParameter("@NewInvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(taxItem("InvoiceLineKey"), 0, ""), 0, 0)

				Try
					oDB.ExecNonQuery(CommandType.Text, sQuery, True)
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting tax into #tInvoiceLineTax", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try

			Next

			' Insert the prepayments into the #appl table
			For Each prepaymentItem In prepayments
				' Call sptInvoiceSaveTempApplications to populate tApplTemp 
				' and #tAppl for the Checks (or cash receipts)  that were on the invoice

				oDB.RemoveParameters(False)
				' This overload takes no SqlDbType. The entity name tells the shared procedure
				' that the application came from a check.
				oDB.AddParameter("@Entity", "tCheckAppl", 0, 0)
				' The check application key identifies the existing application, and @EntityKey
				' identifies the check itself.
				oDB.AddParameter("@ApplKey", SqlDbType.Int, 16, OverrideBlank(prepaymentItem("CheckApplKey"), 0, ""), 0, 0)
				oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(prepaymentItem("CheckKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(prepaymentItem("Amount"), 0, "", 2), 0, 0)
				' The description's size is computed from its defaulted text, in the same way as
				' the line description.
				oDB.AddParameter("@Description", SqlDbType.Text, Len(OverrideBlank(prepaymentItem("Description"), "")), DBValue(OverrideBlank(prepaymentItem("Description"), "")), 0, 0)
				' Prepayments, credits and advance bills are all sent with the 'update' action.
				oDB.AddParameter("@Action", SqlDbType.VarChar, 50, "update", 0, 0)

				Try
					oDB.ExecNonQuery("sptInvoiceSaveTempApplications")
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting prepayments into #tAppl", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try
			Next

			' Insert the credits into the #appl table
			For Each creditItem In credits

				' Call sptInvoiceSaveTempApplications to populate tApplTemp and #tAppl for the InvoiceCredits 
				oDB.RemoveParameters(False)
				' The same procedure handles credits. Only the entity name and the source fields
				' differ from the prepayment loop.
				oDB.AddParameter("@Entity", "tInvoiceCredit", 0, 0)
				oDB.AddParameter("@ApplKey", SqlDbType.Int, 16, OverrideBlank(creditItem("InvoiceCreditKey"), 0, ""), 0, 0)
				' For credits, @EntityKey is the crediting invoice's key, taken from the row's
				' InvoiceKey.
				oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(creditItem("InvoiceKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(creditItem("Amount"), 0, "", 2), 0, 0)
				oDB.AddParameter("@Description", SqlDbType.Text, Len(OverrideBlank(creditItem("Description"), "")), DBValue(OverrideBlank(creditItem("Description"), "")), 0, 0)
				oDB.AddParameter("@Action", SqlDbType.VarChar, 50, "update", 0, 0)

				Try
					oDB.ExecNonQuery("sptInvoiceSaveTempApplications")
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting credits into #tAppl", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try
			Next

			' Insert the adv billings into the #appl table
			For Each advbillItem In advbills

				' Call sptInvoiceSaveTempApplications to populate tApplTemp and #tAppl for the Advanced Billings 
				oDB.RemoveParameters(False)
				' The same procedure handles advance bills, with the advance-bill application key
				' and the advance-bill invoice key.
				oDB.AddParameter("@Entity", "tInvoiceAdvanceBill", 0, 0)
				oDB.AddParameter("@ApplKey", SqlDbType.Int, 16, OverrideBlank(advbillItem("InvoiceAdvanceBillKey"), 0, ""), 0, 0)
				oDB.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(OverrideBlank(advbillItem("InvoiceKey"), 0, ""), 0), 0, 0)
				oDB.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(advbillItem("Amount"), 0, "", 2), 0, 0)
				' Advance bills carry no description, so a null is sent with a fixed size of 16.
				oDB.AddParameter("@Description", SqlDbType.Text, 16, DBNull.Value, 0, 0)
				oDB.AddParameter("@Action", SqlDbType.VarChar, 50, "update", 0, 0)

				Try
					oDB.ExecNonQuery("sptInvoiceSaveTempApplications")
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting advance billings into #tAppl", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try
			Next

			' Update the #InvoiceAdvanceBillTax table with the tax on the advance bill invoice
			For Each advbilltaxItem In advbilltaxes
				' Each advance-bill tax row links the current invoice and the advance-bill invoice
				' to a sales tax, with the fixed action 'update'.
				sQuery = "insert #tInvoiceAdvanceBillTax (InvoiceKey, AdvBillInvoiceKey, SalesTaxKey, Amount, Action, UpdateFlag)"
				sQuery = sQuery & " values (@InvoiceKey, @AdvBillInvoiceKey, @SalesTaxKey, @Amount, 'update', 0)"
				oDB.RemoveParameters(False)
				oDB.AddParameter("@InvoiceKey", SqlDbType.Int, 16, OverrideBlank(advbilltaxItem("InvoiceKey"), 0, ""), 0, 0)
				oDB.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, OverrideBlank(advbilltaxItem("AdvBillInvoiceKey"), 0, ""), 0, 0)
				oDB.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, OverrideBlank(advbilltaxItem("SalesTaxKey"), 0, ""), 0, 0)
				' The amount is bound as Money with the 2-place OverrideBlank call.
				oDB.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(advbilltaxItem("Amount"), 0, "", 2), 0, 0)

				Try
					oDB.ExecNonQuery(CommandType.Text, sQuery, True)
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting tax into #tInvoiceAdvanceBillTax", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try
			Next

			' Insert the splits 
			For Each splitItem In splits
				' Splits are the only inline insert whose action depends on the row, so the SQL
				' text is finished inside the loop.
				sQuery = "insert #tSplit (InvoiceKey, ClientKey, PercentageSplit, Action, UpdateFlag)"
				sQuery = sQuery & " values (@InvoiceKey, @ClientKey, @PercentageSplit"

				' A split that already has an invoice key is marked 'update'. One with a blank or
				' 0 key is marked 'insert'. For example, a new split row with InvoiceKey ""
				' defaults to 0 and gets 'insert'.
				If OverrideBlank(splitItem("InvoiceKey"), 0, "") > 0 Then
					sQuery = sQuery & " , 'update', 0)"
				Else
					sQuery = sQuery & " , 'insert', 0)"
				End If
				oDB.RemoveParameters(False)
				oDB.AddParameter("@InvoiceKey", SqlDbType.Int, 16, OverrideBlank(splitItem("InvoiceKey"), 0, ""), 0, 0)
				oDB.AddParameter("@ClientKey", SqlDbType.Int, 16, OverrideBlank(splitItem("ClientKey"), 0, ""), 0, 0)
				' The percentage is bound as a decimal through OverrideBlank with a trailing 2.
				oDB.AddParameterDec("@PercentageSplit", OverrideBlank(splitItem("PercentageSplit"), 0, "", 2))

				Try
					oDB.ExecNonQuery(CommandType.Text, sQuery, True)
				Catch ex As Exception
					appendError("The invoice could not be updated, error inserting split into #tSplit", "row", "", "")
					updateDataFillTables = False
					Exit Function
				End Try
			Next


			' **** Update the #Tax table with the transaction-level taxes
			parentlKey = OverrideBlank(invoice("ParentInvoiceKey"), 0, "")
			' - only do this if not an AB (Parent <> 0)
			If parentlKey > 0 Then
				For Each invoiceTaxItem In invoicetaxes
					' Transaction-level taxes carry a numeric Type alongside the line key, the
					' sales tax key and the amount.
					sQuery = "insert #tax (InvoiceLineKey, SalesTaxKey, SalesTaxAmount, Type)"
					sQuery = sQuery & " values (@InvoiceLineKey, @SalesTaxKey, @SalesTaxAmount, @Type)"
					oDB.RemoveParameters(False)
					oDB.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, OverrideBlank(invoiceTaxItem("InvoiceLineKey"), 0, ""), 0, 0)
					oDB.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, OverrideBlank(invoiceTaxItem("SalesTaxKey"), 0, ""), 0, 0)
					oDB.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OverrideBlank(invoiceTaxItem("SalesTaxAmount"), 0, "", 2), 0, 0)
					' Type defaults to 0 when blank.
					oDB.AddParameter("@Type", SqlDbType.Int, 16, OverrideBlank(invoiceTaxItem("Type"), 0, ""), 0, 0)

					Try
						oDB.ExecNonQuery(CommandType.Text, sQuery, True)
					Catch ex As Exception
						appendError("The invoice could not be updated, error inserting tax into #tax", "row", "", "")
						updateDataFillTables = False
						Exit Function
					End Try
				Next
			End If

			' This is reached only when no insert failed. Any error above has already returned
			' False.
			updateDataFillTables = True
			Return updateDataFillTables
		End Function

	End Class

End Namespace
