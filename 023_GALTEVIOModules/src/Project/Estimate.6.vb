' Turns selected estimate expense lines into quotes or purchase orders, and serves two estimate
' lookups: the task tree and the labor rate levels. Both creation methods share a flow: list the
' selected line keys in the session temp table #tExpense, call a stored procedure, turn its return
' code into user-facing errors, then read #tExpense back into the response and log one event per
' new document. Each creation method creates #tExpense with AutoCloseConnection off and drops it
' in a Finally before turning the flag back on. All methods call initRequest first and return its
' response at once when it fails.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Data
Imports System.Math
Imports System.Web.Configuration
Imports System.Security.Cryptography
Imports GALTEVIO.Modules.Accounting


Namespace Project
Partial Public Class Estimate
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

			''' <summary>
			''' Builds quotes from the expense lines in parms("EstimateTaskExpenses") for one
			''' estimate, returning the expense rows that got a quote detail under "quotes".
			''' </summary>
			Function createQuoteMultiple(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim s As New DBSession
		s.Load("user", userKey, False)

		estimateKey = u.OverrideBlank(parms("EstimateKey"), 0, "")
		Dim estimateTaskExpenses As Array = parms("EstimateTaskExpenses")

		' A #-prefixed SQL Server temp table lasts only for its session, so the flag stays off
		' until the Finally below, covering the create, inserts, procedure call and read-back.
		d.AutoCloseConnection = False
		Try
		d.RemoveParameters()
		' Errors are swallowed so a #tExpense left from an earlier call on the same session is
		' reused; the TRUNCATE then clears its leftover rows.
		Try : d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tExpense (EstimateTaskExpenseKey int null, QuoteKey int null, QuoteDetailKey int null, QuoteNumber int null)", True) : Catch : End Try
		Try : d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tExpense", True) : Catch : End Try

		Dim lExpenseKey As Long
		' Adds one row per selected line with only EstimateTaskExpenseKey set. An empty array adds
		' no rows.
		For Each o In estimateTaskExpenses
			lExpenseKey = o("EstimateTaskExpenseKey")
			d.RemoveParameters()
			Dim sInsert As String = "INSERT #tExpense (EstimateTaskExpenseKey) VALUES (" & lExpenseKey & ")"
			d.ExecNonQuery(CommandType.Text, sInsert, True)
		Next


		Try
			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@UserKey", userKey)
			' The return value is treated as success when zero or more; -1 to -7 each map to a
			' specific message below.
			d.ExecNonQuery("sptEstimateTaskExpenseToQuoteAll")

			If d.ErrorCount <> 0 Then
				appendError("The quote could not be created", "row")
			Else
				Dim lRetVal As Long = d.ReturnValue
				' Exit Try skips the Select Case. A negative code outside -1 to -7 adds no error
				' here.
				If lRetVal >= 0 Then
					Exit Try
				End If

				Select Case lRetVal
					Case -1
						appendError("The estimate could not be found or is approved", "row")
					Case -2
						appendError("No estimate expense line has been selected", "row")
					Case -3
						appendError("All estimate expense lines selected have already a quote", "row")
					Case -4
						appendError("A Class ID is missing for an estimate expense line", "row")
					Case -5
						appendError("The quote header could not be created", "row")
					Case -6
						appendError("A quote detail line could not be created", "row")
					Case -7
						appendError("An estimate expense line could not be updated", "row")
				End Select
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		' This method fills only EstimateTaskExpenseKey, so a row is returned only once
		' QuoteDetailKey has been set during the procedure call. Rows whose line got no quote are
		' left out.
		Dim sSelect As String = "select * from #tExpense where QuoteDetailKey is not null "
		d.RemoveParameters()
		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSelect)
		data.Add("quotes", dt)

		Dim drEstimate As DataRow = f.GetEstimateRow(estimateKey)
		Dim sMessage As String = ""
		Dim lLastQuoteKey As Integer = 0
		' One event is logged each time the QuoteKey differs from the previous row's, and keys of
		' zero or less are skipped. Rows with QuoteKey 7, 7, 9 log quotes 7 and 9 once each.
		For Each dtr In dt.Rows
			sMessage = "Quote Number: " & u.OverrideBlank(dtr("QuoteNumber")) & " was added to Estimate: " & u.OverrideBlank(drEstimate("EstimateName"))
			If u.OverrideBlank(dtr("QuoteKey"), 0, "") > 0 AndAlso lLastQuoteKey <> u.OverrideBlank(dtr("QuoteKey"), 0, "") Then
				lLastQuoteKey = u.OverrideBlank(dtr("QuoteKey"), 0, "")
				f.LogEvent(s, "Quote", u.OverrideBlank(dtr("QuoteKey"), 0, ""), "Quote Created", u.OverrideBlank(drEstimate("ProjectKey"), 0, ""), sMessage, "", "", 0)
			End If
		Next

		Finally
		' The drop runs even after an error, so the next call on the same session starts without
		' the table. Its own failure is ignored.
		Try
			d.ExecNonQuery(CommandType.Text, "DROP TABLE #tExpense", True)
		Catch
		End Try
		d.AutoCloseConnection = True
		End Try

		Return setResponse()
	End Function


			''' <summary>
			''' Creates purchase orders for the selected estimate expense lines, one procedure call
			''' per item type the user has rights for. It first saves any vendor sent with each line
			''' and returns every selected line's row under "POs".
			''' </summary>
			Function createPOMultiple(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim s As New DBSession
		s.Load("user", userKey, False)
		Dim aTypes As New ArrayList

		estimateKey = u.OverrideBlank(parms("EstimateKey"), 0, "")
		Dim estimateTaskExpenses As Array = parms("EstimateTaskExpenses")

		'Get the distinct Item types for the selected estimate expense lines
		Dim sGroupItemKey As String = "0"
		' Keys 12 and 15 give "0,12,15". The leading 0 keeps the IN list valid when no lines are
		' sent.
		For Each o In estimateTaskExpenses
			sGroupItemKey += "," & u.OverrideBlank(o("EstimateTaskExpenseKey"), 0, "")
		Next
		Dim sSelect As String = "select distinct(isnull(i.ItemType, 0)) as ItemType "
		sSelect &= " from tEstimateTaskExpense ete (nolock) "
		sSelect &= " left outer join tItem i (nolock) on ete.ItemKey = i.ItemKey "
		sSelect &= " where ete.EstimateKey = " & estimateKey
		' Lines with no matching item count as type 0. Type 3 lines are left out, so no PO call is
		' made for them.
		sSelect &= " and isnull(i.ItemType, 0) <> 3 "
		sSelect &= " and ete.EstimateTaskExpenseKey in (" & sGroupItemKey & ") "
		d.RemoveParameters()
		Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sSelect)

		Dim bPenaltyPurchase As Boolean = True
		Dim bPenaltyMedia As Boolean = True
		Dim bPenaltyBroadcast As Boolean = True

		' Each distinct type is checked against its own right. A missing right sets that type's
		' flag to False and keeps the type out of aTypes. Types other than 0, 1 and 2 are neither
		' checked nor processed.
		For Each drv As DataRowView In dv
			Select Case u.OverrideNull(drv("ItemType"), 0)
				Case 0
					If Not s.Right("purch_editpo") Then
						bPenaltyPurchase = False
					Else
						aTypes.Add(0)
					End If
				Case 1
					If Not s.Right("media_editio") Then
						bPenaltyMedia = False
					Else
						aTypes.Add(1)
					End If
				Case 2
					If Not s.Right("media_editbc") Then
						bPenaltyBroadcast = False
					Else
						aTypes.Add(2)
					End If
			End Select
		Next

		' Missing rights only add errors. The vendor update and the PO calls for permitted types
		' still run.
		If Not bPenaltyPurchase Then
			appendError("You have no right to create POs for Purchase Items", "row")
		End If

		If Not bPenaltyMedia Then
			appendError("You have no right to create POs for Media Items", "row")
		End If

		If Not bPenaltyBroadcast Then
			appendError("You have no right to create POs for Broadcast Items", "row")
		End If

		'Save Estimate Expense Line Vendor
		Dim lExpenseKey, lVendor As Long
		' Vendor keys are written before any PO is attempted, and they stay saved even when PO
		' creation later fails.
		For Each o In estimateTaskExpenses
			lExpenseKey = o("EstimateTaskExpenseKey")
			lVendor = u.OverrideBlank(o("VendorKey"), 0, "")
			If lVendor > 0 Then
				d.RemoveParameters()
				sSelect = "UPDATE tEstimateTaskExpense SET VendorKey = " & lVendor & " WHERE EstimateTaskExpenseKey = " & lExpenseKey
				d.ExecNonQuery(CommandType.Text, sSelect, True)
			End If
		Next

		d.AutoCloseConnection = False
		Try
		d.RemoveParameters()
		Try
			' The identity column numbers the rows in insert order, which the INSERT below sets by
			' DisplayOrder.
			sSelect = "CREATE TABLE #tExpense (ExpenseKey int identity(1,1), EstimateTaskExpenseKey int null, ItemType int null "
			sSelect &= ", PurchaseOrderKey int null, PurchaseOrderNumber varchar(100) null "
			sSelect &= ", PODCount int null, PODBillableCost money null)"
			d.ExecNonQuery(CommandType.Text, sSelect, True)
		Catch
		End Try
		Try : d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tExpense", True) : Catch : End Try

		d.RemoveParameters()
		' Only lines that exist in tEstimateTaskExpense are inserted. Their key list is the same
		' one used for the item type query.
		sSelect = "INSERT #tExpense (EstimateTaskExpenseKey) "
		sSelect &= " SELECT EstimateTaskExpenseKey FROM tEstimateTaskExpense (NOLOCK) "
		sSelect &= " WHERE EstimateTaskExpenseKey IN (" & sGroupItemKey & ") "
		sSelect &= " ORDER BY DisplayOrder "
		d.ExecNonQuery(CommandType.Text, sSelect, True)

		' A failure for one item type is recorded, and the loop goes on to the next type.
		For Each oItemType In aTypes
			Dim iItemType As Integer = CInt(oItemType)
			Try
				d.RemoveParameters()
				d.AddParameter("@EstimateKey", estimateKey)
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@iItemType", iItemType)
				d.AddParameter("@CheckTaskPercComp", 1)
				d.ExecNonQuery("sptEstimateTaskExpenseToPOAll")

				If d.ErrorCount <> 0 Then
					appendError("The PO could not be created", "row")
				Else
					Dim lRetVal As Long = d.ReturnValue
					If lRetVal >= 0 Then
						Exit Try
					End If

					Select Case lRetVal
						Case -1
							appendError("The estimate could not be found or is not approved", "row")
						Case -2
						Case -3
							' The message says "the" line when one line was sent and "an" line
							' when several were.
							If estimateTaskExpenses.Length = 1 Then
								appendError("A Vendor is missing for the estimate expense line, unapprove and save the estimate line with a vendor", "row")
							Else
								appendError("A Vendor is missing for an estimate expense line, unapprove and save the estimate line with a vendor", "row")
							End If
						Case -4
							If estimateTaskExpenses.Length = 1 Then
								appendError("A Class is missing for the estimate expense line, unapprove and save the estimate line with a class", "row")
							Else
								appendError("A Class is missing for an estimate expense line, unapprove and save the estimate line with a class", "row")
							End If
						Case -5
							appendError("The PO header could not be created", "row")
						Case -51
							appendError("The PO number could not be generated", "row")
						Case -52
							appendError("The project status of the project does not accept expenses", "row")
						Case -6
							appendError("A PO detail line could not be created", "row")
						Case -7
							appendError("An estimate expense line could not be updated", "row")
						Case -8
							appendError("A task is 100% complete and you have no rights to charge completed tasks", "row")
						Case -9
							appendError("Media orders cannot be created when the project currency is not the home currency", "row")
						Case -10
							appendError("The project is missing an office", "row")
						Case -11
							appendError("An item on an expense line is missing a department", "row")
						' Any return code not listed above gets this generic message.
						Case Else
							appendError("The PO could not be created.", "row")
					End Select
				End If
			Catch ex As Exception
				appendError(ex.Message, "row")
			End Try
		Next

		' Unlike the quote method, every inserted row is returned, including lines that got no
		' purchase order.
		sSelect = "select * from #tExpense "
		d.RemoveParameters()
		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSelect)
		data.Add("POs", dt)

		Dim drEstimate As DataRow = f.GetEstimateRow(estimateKey)
		Dim sMessage As String = ""
		Dim lLastPOKey As Integer = 0
		' As with quotes, an event is logged only when PurchaseOrderKey changes from the previous
		' row and is above zero.
		For Each dtr In dt.Rows
			sMessage = "Purchase Order " & u.OverrideBlank(dtr("PurchaseOrderNumber"), "") & " was added to Estimate: " & u.OverrideBlank(drEstimate("EstimateName"))
			If u.OverrideBlank(dtr("PurchaseOrderKey"), 0, "") > 0 AndAlso lLastPOKey <> u.OverrideBlank(dtr("PurchaseOrderKey"), 0, "") Then
				lLastPOKey = u.OverrideBlank(dtr("PurchaseOrderKey"), 0, "")
				f.LogEvent(s, "Purchase Order", u.OverrideBlank(dtr("PurchaseOrderKey"), 0, ""), "Insert", u.OverrideBlank(drEstimate("ProjectKey"), 0, ""), sMessage, u.OverrideBlank(dtr("PurchaseOrderNumber"), ""), "", 0)
			End If
		Next

		Finally
		Try
			d.ExecNonQuery(CommandType.Text, "DROP TABLE #tExpense", True)
		Catch
		End Try
		d.AutoCloseConnection = True
		End Try

		Return setResponse()
	End Function


			''' <summary>
			''' Returns the task tree for the entity type and key sent with the request, scoped to
			''' the current user.
			''' </summary>
			Function taskTreeLookup(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		d.RemoveParameters()
		d.AddParameter("@Entity", u.OverrideBlank(parms("Entity"), ""))
		d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), 0, ""))
		d.AddParameter("@UserKey", userKey)
		dt = d.ExecuteDataTable("sptEstimateTaskTempGetTreeLookup")

		' No table is added when the lookup returns no rows.
		If d.Populated Then
			addTable(dt, "table")
		End If

		setEndTime()
		Return response
	End Function


			''' <summary>
			''' Fetches labor rate levels for one service in the context of the given project,
			''' campaign, lead and estimate.
			''' </summary>
			Function getRateLevels(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim aSO As ASObject = parms("levels")
		Dim lServiceKey As Long = u.OverrideBlank(aSO("ServiceKey"), 0, "")
		Dim dsMulti As DataSet

		d.RemoveParameters()
		d.AddParameter("@ServiceKey", u.OverrideBlank(aSO("ServiceKey"), 0, ""))
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ProjectKey", u.OverrideBlank(aSO("ProjectKey"), 0, ""))
		d.AddParameter("@CampaignKey", u.OverrideBlank(aSO("CampaignKey"), 0, ""))
		d.AddParameter("@LeadKey", u.OverrideBlank(aSO("LeadKey"), 0, ""))
		d.AddParameter("@EstimateKey", u.OverrideBlank(aSO("EstimateKey"), 0, ""))
		' Five numbered levels are sent, each with hours, rate, gross and a GetDefault flag. Blank
		' values become 0.
		d.AddParameter("@Hours1", u.OverrideBlank(aSO("Hours1"), 0.0, "", 4))
		d.AddParameter("@Rate1", u.OverrideBlank(aSO("Rate1"), 0.0, "", 5))
		d.AddParameter("@Gross1", u.OverrideBlank(aSO("Gross1"), 0.0, "", 2))
		d.AddParameter("@GetDefault1", u.OverrideBlank(aSO("GetDefault1"), 0, ""))
		d.AddParameter("@Hours2", u.OverrideBlank(aSO("Hours2"), 0.0, "", 4))
		d.AddParameter("@Rate2", u.OverrideBlank(aSO("Rate2"), 0.0, "", 5))
		d.AddParameter("@Gross2", u.OverrideBlank(aSO("Gross2"), 0.0, "", 2))
		d.AddParameter("@GetDefault2", u.OverrideBlank(aSO("GetDefault2"), 0, ""))
		d.AddParameter("@Hours3", u.OverrideBlank(aSO("Hours3"), 0.0, "", 4))
		d.AddParameter("@Rate3", u.OverrideBlank(aSO("Rate3"), 0.0, "", 5))
		d.AddParameter("@Gross3", u.OverrideBlank(aSO("Gross3"), 0.0, "", 2))
		d.AddParameter("@GetDefault3", u.OverrideBlank(aSO("GetDefault3"), 0, ""))
		d.AddParameter("@Hours4", u.OverrideBlank(aSO("Hours4"), 0.0, "", 4))
		d.AddParameter("@Rate4", u.OverrideBlank(aSO("Rate4"), 0.0, "", 5))
		d.AddParameter("@Gross4", u.OverrideBlank(aSO("Gross4"), 0.0, "", 2))
		d.AddParameter("@GetDefault4", u.OverrideBlank(aSO("GetDefault4"), 0, ""))
		d.AddParameter("@Hours5", u.OverrideBlank(aSO("Hours5"), 0.0, "", 4))
		d.AddParameter("@Rate5", u.OverrideBlank(aSO("Rate5"), 0.0, "", 5))
		d.AddParameter("@Gross5", u.OverrideBlank(aSO("Gross5"), 0.0, "", 2))
		d.AddParameter("@GetDefault5", u.OverrideBlank(aSO("GetDefault5"), 0, ""))
		dsMulti = d.ExecuteDataset("sptEstimateTaskLaborLevelGetPopup")

		' The procedure's result must hold at least two tables: the first is returned as the
		' levels and the second as the users.
		data.Add("levels", dsMulti.Tables(0))
		data.Add("users", dsMulti.Tables(1))

		setEndTime()
		Return response

	End Function

End Class
End Namespace
