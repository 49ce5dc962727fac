' Attaches a set of billable transactions (time, misc cost, expense receipt, voucher detail and
' purchase order detail) to an existing invoice line and, when Avalara tax is on, gets tax for
' them and stores the tax rows and totals. addTransactions reads its inputs from parms, which
' initRequest fills, and writes every SQL command through the shared dataProxy. It stages the
' transactions in a session temp table, then has a stored procedure attach the staged rows to the
' line. With tax on, it reloads the invoice header into data, builds one tax line per transaction,
' and hands them to AvalaraAvaTax through data. Errors are reported through appendError followed
' by setResponse.
#Region " Imports "

Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Web.HttpUtility
Imports com.TheSilentGroup
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Utility
Imports WJAPP.Data
Imports WJAPP.Application
Imports System.Math
Imports AuthorizeNet
Imports nsoftware.InEBank
Imports System.ComponentModel
Imports Google.Ads.Common
Imports System.Security.Cryptography
Imports QRCoder
Imports ComponentSpace.Saml2
Imports Aspose.Pdf
Imports ChilkatDotNet45
Imports Aspose.Pdf.Plugins
Imports Aspose.Pdf.Text
Imports Google.Apis.Drive.v3.Data
Imports Google.Documents
Imports Google.GData.Document
Imports Google.Documents.Document
Imports Google.GData.Spreadsheets
Imports Google.GData.Documents
Imports Google.Apis.Drive.v3
Imports Google.Apis.Services
Imports System.Web.Script.Serialization

#End Region
Namespace WJAPP.Modules.Billing
	Partial Public Class ClientInvoice
		Inherits RemoteObjectHandler
		Implements IValidation
		
#Region " Functions "

		''' <summary>
		''' Expects parms keys transactions, invoiceKey, invoiceLineKey and invoiceNumber. Each
		''' transaction is read by name for Entity, EntityKey, TotalCost, TaskKey, ItemKey,
		''' Quantity, BillableCost, ItemID and ItemName. Every exit returns setResponse, with error
		''' -706 or -705 appended on the two tax failure paths.
		''' </summary>
		Public Function addTransactions(ByVal request As ASObject) As ASObject

			' When initRequest fails, the response it prepared is returned and nothing is written.
			If Not (initRequest(request, True, False)) Then
				Return response
			Else
				Dim oTr As Array = parms("transactions")
				Dim nInvoiceKey As Long = parms("invoiceKey")
				Dim nInvoiceLineKey As Long = parms("invoiceLineKey")
				Dim InvoiceNumber As String = parms("invoiceNumber")
				Dim sEntity As String = ""
				Dim sEntityKey As String = ""
				Dim sEntityGuid As String = ""
				Dim sKeyFld As String = ""
				Dim sEntityID As String = ""
				' Despite its prefix this is a String, because the key may be a numeric ID or, for
				' time entries, a GUID in text form.
				Dim nEntityKey As String = ""
				Dim sMsg As String = ""
				Dim sql As String = ""
				' A missing preference counts as 0, which turns off the tax steps.
				Dim AvalaraEnabled As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
				Dim nTotalAmount As Double = 0.00
				Dim sMsg1 As String
				
				' A # temp table lasts only as long as its SQL Server session. AutoCloseConnection
				' is switched off so the table survives until sptInvoiceLineInsertTransactions
				' runs on the same connection below.
				sql = "create table #tInvoiceLineTransaction ("
				sql &= "Entity varchar(50) null,"
				sql &= "EntityKey int null,"
				sql &= "EntityGuid uniqueidentifier null)"
				' Each command in this method is preceded by RemoveParameters, so parameters added
				' for one call are not sent with the next.
				dataProxy.RemoveParameters(False)
				dataProxy.AutoCloseConnection = False
				dataProxy.ExecNonQuery(CommandType.Text, sql, True)
				
				' First pass: stages each transaction and logs it. The invoice line itself is only
				' changed after the loop ends.
				For i = 0 To oTr.Length - 1
					sEntity = OverrideBlank(oTr(i)("Entity"), "")
					nEntityKey = OverrideBlank(oTr(i)("EntityKey"), "")
					
					'EntityKey,Entity
					Select Case Left(sEntity, 1)
						Case "T"
							sKeyFld = "tTime"
							sEntityID = "null"
							sEntityGuid = nEntityKey
						Case "M"
							sKeyFld = "tMiscCost"
							sEntityID = nEntityKey
							sEntityGuid = "null"
						Case "E"
							sKeyFld = "tExpenseReceipt"
							sEntityID = nEntityKey
							sEntityGuid = "null"
						Case "V"
							sKeyFld = "tVoucherDetail"
							sEntityID = nEntityKey
							sEntityGuid = "null"
						Case "P"
							sKeyFld = "tPurchaseOrderDetail"
							sEntityID = nEntityKey
							sEntityGuid = "null"
					End Select
					
					dataProxy.RemoveParameters(False)
					dataProxy.AddParameter("@Entity", sKeyFld)
					' The text "null" is used as a marker and is sent as DBNull rather than as a
					' string.
					dataProxy.AddParameter("@EntityKey", If(sEntityID = "null", DBNull.Value, CObj(sEntityID)))
					' The GUID parameter is added only when there is a GUID; otherwise the SQL
					' text itself writes null into EntityGuid.
					If sEntityGuid = "null" Then
						dataProxy.ExecNonQuery(CommandType.Text, "insert #tInvoiceLineTransaction (Entity,EntityKey,EntityGuid) values (@Entity,@EntityKey,null)", True)
					Else
						dataProxy.AddParameter("@EntityGuid", sEntityGuid)
						dataProxy.ExecNonQuery(CommandType.Text, "insert #tInvoiceLineTransaction (Entity,EntityKey,EntityGuid) values (@Entity,@EntityKey,@EntityGuid)", True)
					End If
					
					' The amount is used only in the log message text.
					nTotalAmount = OverrideBlank(oTr(i)("TotalCost"), "")
					' The log wording follows the same first letter test. For example, a "TI" row
					' with TotalCost 125.5 logs "A Labor Line with a billed amount of 125.5 was
					' added"; every non-T row is logged as an Expense Line.
					If Left(sEntity, 1) = "T" Then
						sMsg1 = "A Labor Line with a billed amount of " & nTotalAmount & " was added"
					Else
						sMsg1 = "An Expense Line with a billed amount of " & nTotalAmount & " was added"
					End If
					' One log event is written per transaction, before the transactions are
					' attached to the line.
					f.LogEvent(companyKey, userKey, "Client Invoice", nInvoiceKey, ACTION_INSERTED, 0, sMsg1, InvoiceNumber)
				Next
				
				dataProxy.RemoveParameters(False)
				dataProxy.AddParameter("@InvoiceLineKey", nInvoiceLineKey)
				' Called by name only, on the connection that still holds the temp table filled
				' above, so the procedure can read the staged rows for this line.
				dataProxy.ExecNonQuery("sptInvoiceLineInsertTransactions")
				
				If AvalaraEnabled <> 0 Then
					
					dataProxy.RemoveParameters(False)
					dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
					Dim dr As DataRow
					' The reloaded header provides InvoiceNumber, ClientKey, ProjectKey,
					' GLCompanyKey and ParentInvoiceKey, all used below.
					dr = dataProxy.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
					data("invoiceHeader") = getASObjectFromDataRow(dr, False)
					
					' Tax is requested only when the invoice has a number.
					If OverrideBlank(data("invoiceHeader")("InvoiceNumber"), "") <> "" Then
						
						Dim lines As New ArrayList()
						' A blank GLCompanyKey on the header is passed as 0.
						Dim avatax As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(data("invoiceHeader")("GLCompanyKey"), 0), False)
						Dim TaxResponse As AvaTaxResponse
						
						
						
						' Second pass over the same array. It looks up each transaction's tax code
						' through the client, project, task and item hierarchy, and builds one tax
						' line per transaction.
						For i = 0 To oTr.Length - 1
							sEntity = OverrideBlank(oTr(i)("Entity"), "")
							nEntityKey = OverrideBlank(oTr(i)("EntityKey"), "")
							
							dataProxy.RemoveParameters(False)
							dataProxy.AddParameter("@ClientKey", data("invoiceHeader")("ClientKey"))
							dataProxy.AddParameter("@ProjectKey", data("invoiceHeader")("ProjectKey"))
							dataProxy.AddParameter("@TaskKey", oTr(i)("TaskKey"))
							dataProxy.AddParameter("@Entity", sEntity)
							dataProxy.AddParameter("@EntityKey", oTr(i)("ItemKey"))
							
							' Besides the tax code, the row's Level and LevelKey record where in
							' the hierarchy the code was found. They are sent as ref1 and ref2 and
							' come back for the tax detail insert.
							Dim dr3 As DataRow = dataProxy.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
							' A transaction with no tax code anywhere in the hierarchy has its
							' billing reset to zero amounts, and the method returns -706 before
							' any tax request. Transactions handled earlier in this loop stay
							' added.
							If dr3 Is Nothing OrElse OverrideNull(dr3("AvalaraTaxCode")) = "" Then
								' "TI" entries are reset by time key, hours and rate. All other
								' entries are reset by entity, key and amount. Both paths use the
								' same procedure.
								If oTr(i)("Entity") <> "TI" Then
									dataProxy.RemoveParameters(False)
									dataProxy.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, nInvoiceLineKey)
									dataProxy.AddParameter("@Entity", sEntity)
									dataProxy.AddParameter("@EntityKey", nEntityKey)
									dataProxy.AddParameter("@BilledItem", 0)
									dataProxy.AddParameter("@AmountBilled", 0.00)
									dataProxy.AddParameter("@BilledComment", SqlDbType.VarChar, 2000, "")
									dataProxy.AddParameter("@Action", SqlDbType.Int, 16, 0)
									dataProxy.ExecNonQuery("sptInvoiceLineUpdateExpenses")
								Else
									dataProxy.RemoveParameters(False)
									dataProxy.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, nInvoiceLineKey)
									dataProxy.AddParameter("@TimeKey", nEntityKey)
									dataProxy.AddParameter("@BilledHours", 0.00)
									dataProxy.AddParameter("@BilledRate", 0.00)
									dataProxy.AddParameter("@BilledService", 0)
									dataProxy.AddParameter("@BilledComment", SqlDbType.VarChar, 2000, "")
									dataProxy.AddParameter("@Action", SqlDbType.Int, 16, 0)
									dataProxy.ExecNonQuery("sptInvoiceLineUpdateExpenses")
								End If
								
								appendError("-706", "row")
								Return setResponse()
								
							Else
								
								Dim taxCode As String = dr3("AvalaraTaxCode")
								
								Dim sNumber As String = nInvoiceLineKey & "|" & oTr(i)("EntityKey")
								If oTr(i)("Entity") <> "TI" Then
									
									Dim lineitems As New ArrayList()
									Dim subitemsh As New ASObject()
									subitemsh.Add("number", sNumber)
									subitemsh.Add("quantity", oTr(i)("Quantity"))
									subitemsh.Add("amount", oTr(i)("BillableCost"))
									subitemsh.Add("taxCode", taxCode)
									' The item code packs entity and item key, e.g. "ER|14". It is
									' split on "|" when the response is read to get the entity and
									' key stored on each tax row.
									subitemsh.Add("itemCode", oTr(i)("Entity") & "|" & oTr(i)("ItemKey"))
									subitemsh.Add("description", oTr(i)("ItemID") & "-" & oTr(i)("ItemName"))
									' When the hierarchy row has no Level or LevelKey, the
									' transaction's own entity and key stand in for them.
									subitemsh.Add("ref1", OverrideBlank(dr3("Level"), sEntity))
									subitemsh.Add("ref2", OverrideBlank(dr3("LevelKey"), nEntityKey))
									
									lines.Add(subitemsh)
									
								Else
									
									Dim lineitems As New ArrayList()
									Dim subitemsh As New ASObject()
									subitemsh.Add("number", sNumber)
									subitemsh.Add("quantity", oTr(i)("Quantity"))
									subitemsh.Add("amount", oTr(i)("BillableCost"))
									subitemsh.Add("taxCode", taxCode)
									' Time lines are sent with the entity "tService", e.g.
									' "tService|37", so their tax rows are stored against tService
									' with key 37.
									subitemsh.Add("itemCode", "tService|" & oTr(i)("ItemKey"))
									subitemsh.Add("description", oTr(i)("ItemID") & "-" & oTr(i)("ItemName"))
									subitemsh.Add("ref1", OverrideBlank(dr3("Level"), sEntity))
									subitemsh.Add("ref2", OverrideBlank(dr3("LevelKey"), nEntityKey))
									lines.Add(subitemsh)
									
								End If
								
							End If
							
						Next
						
						' The lines are stored in data before addTransactionLines is called, which
						' receives response rather than the lines themselves.
						data("invoiceLines") = lines
						
						' The placeholder is replaced at once by the object that
						' addTransactionLines returns.
						TaxResponse = New AvaTaxResponse(Nothing)
						TaxResponse = avatax.addTransactionLines(response)
						
						
						' If the tax request reports an error, the transactions stay on the line
						' without tax rows, and the normal response is returned.
						If OverrideBlank(TaxResponse.errorMessage) = "" And TaxResponse.hasError = False Then
							
							' Each response line may carry several detail entries. Each entry
							' becomes one sales tax lookup, one tax detail row and one line tax
							' row.
							For Each lns In TaxResponse.resp("lines")
								For Each ds In lns("details")
									' The fractional rate is scaled to a percentage for the sales
									' tax lookup, e.g. 0.0625 becomes 6.25. The tax detail insert
									' below keeps the unscaled rate.
									Dim iTaxRate As Decimal = (ds("rate") * 100)
									Dim sItemCode As Array = lns("itemCode").Split("|")
									Dim sItemEntity As String = sItemCode(0)
									' The key part of the item code is converted to Integer, so it
									' must be numeric.
									Dim sEntitiesKey As Integer = sItemCode(1)
									
									Dim arLnNo As Array = lns("lineNumber").Split("|")
									' The invoice line key is taken back from the response. Since
									' every line was built from the same key, the value stays the
									' same. sCode is the transaction's EntityKey and is stored as
									' @KeyFld.
									nInvoiceLineKey = arLnNo(0)
									Dim sCode As String = arLnNo(1)
									
									dataProxy.RemoveParameters(False)
									dataProxy.AddParameter("@CompanyKey", companyKey)
									dataProxy.AddParameter("@AvalaraTaxCode", lns("taxCode"))
									dataProxy.AddParameter("@TaxName", ds("taxName"))
									dataProxy.AddParameter("@TaxRate", SqlDbType.Decimal, 16, iTaxRate, 24, 12)
									dataProxy.AddParameter("@RegionID", SqlDbType.Int, OverrideBlank(ds("taxRegionId"), 0))
									dataProxy.AddParameter("@Region", ds("region"))
									dataProxy.AddParameter("@JurisTypeCode", ds("jurisType"))
									dataProxy.AddParameter("@JurisType", ds("jurisdictionType"))
									dataProxy.AddParameter("@JurisCode", ds("jurisCode"))
									dataProxy.AddParameter("@JurisID", SqlDbType.BigInt, OverrideBlank(ds("jurisdictionId"), 0))
									dataProxy.AddParameter("@JurisName", ds("jurisName"))
									dataProxy.AddParameter("@RateRuleID", OverrideBlank(ds("rateRuleId")))
									' The row is matched on the company, tax code, tax name, rate
									' and jurisdiction fields. Its SalesTaxKey links both inserts
									' that follow.
									Dim drSalesTax As DataRow = dataProxy.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
									Dim nSalesTax As Integer
									' If no sales tax row is returned, or its SalesTaxKey is
									' blank, the whole invoice is deleted along with its action
									' log record, and error -705 is returned.
									If Not drSalesTax Is Nothing Then
										If OverrideNull(drSalesTax("SalesTaxKey")) = "" Then
																					
											dataProxy.RemoveParameters(False)
											dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
											dataProxy.AddParameter("@RemoveActionLogRecord", 1)
											dataProxy.ExecNonQuery("sptInvoiceDelete")
											
											appendError("-705", "row")
											Return setResponse()
										End If
									Else
										
										dataProxy.RemoveParameters(False)
										dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
										dataProxy.AddParameter("@RemoveActionLogRecord", 1)
										dataProxy.ExecNonQuery("sptInvoiceDelete")
										
										appendError("-705", "row")
										Return setResponse()
									End If
									
									' Reached only when the row exists and its key is not blank,
									' because both other cases return above.
									nSalesTax = drSalesTax("SalesTaxKey")
									
									
									
									dataProxy.RemoveParameters(False)
									dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
									dataProxy.AddParameter("@InvoiceLineKey", nInvoiceLineKey)
									dataProxy.AddParameter("@KeyFld", sCode)
									dataProxy.AddParameter("@Entity", sItemEntity)
									dataProxy.AddParameter("@EntityKey", sEntitiesKey)
									dataProxy.AddParameter("@CodeLevelEntity", OverrideBlank(lns("ref1"), sItemEntity))
									dataProxy.AddParameter("@CodeLevelEntityKey", OverrideBlank(lns("ref2"), sEntitiesKey))
									dataProxy.AddParameter("@AvalaraTaxCode", lns("taxCode"))
									dataProxy.AddParameter("@TaxName", ds("taxName"))
									dataProxy.AddParameter("@TaxableAmount", SqlDbType.Money, 16, ds("taxableAmount"))
									' Unlike @TaxRate in the lookup above, this is the rate as the
									' response gives it, not times 100.
									dataProxy.AddParameter("@TaxRate", SqlDbType.Decimal, 16, ds("rate"), 24, 12)
									dataProxy.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, ds("tax"))
									dataProxy.AddParameter("@AvalaraTransactionID", TaxResponse.resp("id"))
									dataProxy.AddParameter("@RegionID", SqlDbType.Int, ds("taxRegionId"))
									dataProxy.AddParameter("@Region", ds("region"))
									dataProxy.AddParameter("@JurisTypeCode", ds("jurisType"))
									dataProxy.AddParameter("@JurisType", ds("jurisdictionType"))
									dataProxy.AddParameter("@JurisCode", ds("jurisCode"))
									dataProxy.AddParameter("@JurisID", SqlDbType.BigInt, ds("jurisdictionId"))
									dataProxy.AddParameter("@JurisName", ds("jurisName"))
									
									dataProxy.AddParameter("@SalesTaxKey", nSalesTax)
									dataProxy.AddParameter("@TotalAmount", SqlDbType.Money, 16, lns("lineAmount"))
									
									' The identity of the new tax detail row links the line tax
									' row inserted next.
									dataProxy.AddIdentity("@oIdentity")
									dataProxy.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
									Dim invoicetaxavalarakey As Integer = dataProxy.GetIdentity("@oIdentity")
									
									dataProxy.RemoveParameters(False)
									dataProxy.AddParameter("@InvoiceLineKey", nInvoiceLineKey)
									dataProxy.AddParameter("@SalesTaxKey", nSalesTax)
									dataProxy.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, ds("tax"))
									dataProxy.AddParameter("@InvoiceTaxAvalaraKey", invoicetaxavalarakey)
									dataProxy.AddIdentity("@oIdentity")
									
									' The line tax row records this detail's tax amount against
									' the line and the sales tax, linked to the detail row through
									' invoicetaxavalarakey.
									dataProxy.ExecNonQuery("sptInvoiceLineTaxInsert")
									
								Next
								
							Next
							
							' The response's totalTax covers all lines sent, and it is written to
							' both the invoice line and the invoice header.
							dataProxy.RemoveParameters(False)
							' This is the line key parsed last from the response, which equals the
							' key passed in.
							dataProxy.AddParameter("@InvoiceLineKey", nInvoiceLineKey)
							dataProxy.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, TaxResponse.resp("totalTax"))
							dataProxy.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
							
							dataProxy.RemoveParameters(False)
							dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
							dataProxy.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, TaxResponse.resp("totalTax"))
							dataProxy.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
							
							' Invoices with a ParentInvoiceKey get the split bill tax update
							' followed by a summary. All others get a plain amount recalculation.
							If OverrideBlank(data("invoiceHeader")("ParentInvoiceKey"), 0) > 0 Then
								dataProxy.RemoveParameters(False)
								dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
								dataProxy.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")
							
								dataProxy.RemoveParameters(False)
								dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
								dataProxy.ExecNonQuery("sptInvoiceSummary")
							Else
								dataProxy.RemoveParameters(False)
								dataProxy.AddParameter("@InvoiceKey", nInvoiceKey)
								dataProxy.ExecNonQuery("sptInvoiceRecalcAmounts")
							End If
							
						End If
						
					End If
					
				End If
				
				' Also reached when tax is off, when the invoice has no number, or when the tax
				' request fails. In each of these cases the transactions stay attached to the
				' line.
				Return setResponse()
				
			End If
			
		End Function

#End Region

	End Class
End Namespace
