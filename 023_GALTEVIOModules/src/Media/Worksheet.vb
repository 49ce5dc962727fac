' Serves remote requests for media worksheets. It reads and saves a worksheet with its budget,
' demographics, markets and goals, and passes buy-level work (lines, purchase orders, approvals,
' cancellations, buckets, prebilling) to a BuyBase object chosen by PO kind. Each request method
' runs initRequest first and returns response unchanged when that fails; it then builds
' parameters, runs a stored procedure or SQL text, places results through response or addTable,
' and ends with setResponse. Methods that create a temp table (#POKeys, #po, #Goals) or open a
' transaction turn AutoCloseConnection off, so every later command runs on the same connection,
' and turn it back on afterwards. setPrinted, setPrintedMultiple and setEmailedMultiple group buys
' into media orders and stamp them, while the two shared mark methods stamp and log buys with no
' request object.
Imports com.TheSilentGroup
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Namespace Media
''' <summary>
''' Depends on members inherited from TransactionEntryBase: initRequest, parms, response, addTable,
''' appendError, setResponse and data.
''' </summary>
Public Class Worksheet
	Inherits TransactionEntryBase

#Region "Get"
	''' <summary>
	''' Every buy-level request builds its helper here, handing BuyBase.newInstance the PO kind, the
	''' session company and user, and this worksheet instance.
	''' </summary>
	Private Function createBuyObject(ByVal poKind As Short) As BuyBase
		Return BuyBase.newInstance(poKind, companyKey, userKey, Me)
	End Function
	''' <summary>
	''' Always returns the worksheet row and its budget table. The demo, market and goal tables are
	''' added only when the worksheet's POKind is 2.
	''' </summary>
	Public Overrides Function getData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim mediaWorksheetKey As Long
		If Not initRequest(request) Then Return response
		mediaWorksheetKey = u.OverrideBlank(parms("MediaWorksheetKey"), 0)
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
		Dim ws As ASObject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptMediaWorksheetGet"))
		response("worksheet") = ws
		' No RemoveParameters comes before this call, so the budget query reuses the
		' @MediaWorksheetKey parameter already added for the worksheet query.
		addTable(d.ExecuteDataTable("sptMediaWorksheetBudgetGet"), "budget")

		' ws is Nothing when no worksheet row came back, and AndAlso keeps POKind from being read
		' in that case. Worksheets of any other kind return only "worksheet" and "budget".
		If ws Is Nothing = False AndAlso u.OverrideBlank(ws("POKind"), 0) = 2 Then
			'Demos
			addTable(getDemoData(mediaWorksheetKey), "demo")
			'Markets
			d.RemoveParameters()
			' getDemoData cleared the parameter list, so the key has to be added again before the
			' market query.
			d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
			addTable(d.ExecuteDataTable("sptMediaWorksheetMarketGet"), "market")
			'Goals
			addTable(d.ExecuteDataTable("sptMediaGoalGet"), "goal")
		End If

		Return setResponse()
	End Function
	''' <summary>
	''' Used by getData, and by updateData after updateDemo, so the client gets the demo rows as
	''' they stand after the save.
	''' </summary>
	Private Function getDemoData(ByVal mediaWorksheetKey As Long) As DataTable
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
		Return d.ExecuteDataTable("sptMediaWorksheetDemoGet")
	End Function
	''' <summary>
	''' Like the other buy-level methods, this one gives OverrideBlank 1 for poKind, where getData
	''' and updateData give 0 for POKind. If no helper is created, "buy" is left out of the
	''' response.
	''' </summary>
	Public Function getBuyData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			response("buy") = buyHelper.getData(u.OverrideBlank(parms("MediaWorksheetKey"), 0))
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' The IncludeRevs flag goes to getPO together with the PurchaseOrderKey from the request.
	''' </summary>
	Public Function getBuyPO(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim includeRevs As Boolean, poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		includeRevs = u.OverrideBlank(parms("IncludeRevs"), False)
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			response("buy") = buyHelper.getPO(u.OverrideBlank(parms("PurchaseOrderKey"), 0), includeRevs)
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' Same shape as getBuyPO, but calls getPOD with the PurchaseOrderKey and no revision flag.
	''' </summary>
	Public Function getBuyPOD(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			response("buy") = buyHelper.getPOD(u.OverrideBlank(parms("PurchaseOrderKey"), 0))
		End If
		Return setResponse()
	End Function
	Public Function getClientDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@CompanyKey", u.OverrideBlank(parms("ClientKey"), 0))
		d.AddParameter("AllDetails", 0)
		response("clientDefaults") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptCompanyGetAllDetails"))
		Return setResponse()
	End Function
	''' <summary>
	''' The row comes from Framework.Functions.GetProjectRow. "projectDefaults" is set only when a
	''' row is found.
	''' </summary>
	Public Function getProjectDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim dr As DataRow
		If Not initRequest(request) Then Return response
		Dim f As New Framework.Functions
		dr = f.GetProjectRow(u.OverrideBlank(parms("ProjectKey"), 0))
		If Not dr Is Nothing Then response("projectDefaults") = u.getASObjectFromDataRow(dr)
		Return setResponse()
	End Function
	''' <summary>
	''' Returns the single sptCompanyMediaGet row for the requested CompanyMediaKey as
	''' "publicationDefaults".
	''' </summary>
	Public Function getPublicationDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyMediaKey", u.OverrideBlank(parms("CompanyMediaKey"), 0))
		response("publicationDefaults") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptCompanyMediaGet"))
		Return setResponse()
	End Function
	''' <summary>
	''' Only quantity fields are returned, each read through OverrideNull with 0.0 and 2. When no
	''' space row exists, the response carries none of them.
	''' </summary>
	Public Function getSpaceDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim dr As DataRow
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@MediaSpaceKey", u.OverrideBlank(parms("MediaSpaceKey"), 0))
		dr = d.ExecuteDataRow("sptMediaSpaceGet")
		If Not dr Is Nothing Then
			response("Quantity") = u.OverrideNull(dr("Quantity"), 0.0, 2)
			' Quantity1 and Quantity2 are added only when UsingMultipleQty equals 1. Otherwise
			' only Quantity is sent.
			If u.OverrideNull(dr("UsingMultipleQty"), 0) = 1 Then
				response("Quantity1") = u.OverrideNull(dr("Qty1"), 0.0, 2)
				response("Quantity2") = u.OverrideNull(dr("Qty2"), 0.0, 2)
			End If
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' sptCompanyMediaContractGet returns a dataset: table 0 is sent as "contract" and table 1 as
	''' "details".
	''' </summary>
	Public Function getContractDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim ds As DataSet
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyMediaContractKey", u.OverrideBlank(parms("CompanyMediaContractKey"), 0))
		ds = d.ExecuteDataset("sptCompanyMediaContractGet")
		addTable(ds.Tables(0), "contract")
		addTable(ds.Tables(1), "details")
		Return setResponse()
	End Function
	''' <summary>
	''' Returns the premium header with one detail row, picked from ds.Tables(1) by vendor and issue
	''' date. When table 0 is empty, "premiumDefaults" is left out of the response.
	''' </summary>
	Public Function getPremiumDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@MediaPremiumKey", u.OverrideBlank(parms("MediaPremiumKey"), 0))
		Dim ds As DataSet = d.ExecuteDataset("sptMediaPremiumGet")
		Dim dt As DataTable = ds.Tables(0)
		If dt.Rows.Count > 0 Then
			Dim companyMediaKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0)
			Dim premiumAsOb As ASObject = u.getASObjectFromDataRow(dt.Rows(0))
			Dim dv As DataView = ds.Tables(1).DefaultView
			Dim issueDate As DateTime
			Dim dateFilter As String = ""
			' A missing or non-date IssueDate makes the lookup use today's date.
			If IsDate(parms("IssueDate")) = False Then
				issueDate = Today
			Else
				issueDate = CDate(parms("IssueDate"))
			End If
			' The date literal is wrapped in # delimiters, as DataView row filters require. The
			' filter keeps rows whose range covers the issue date at both ends: StartDate <= issue
			' date <= EndDate.
			dateFilter = " AND #" & u.getSQLDate(issueDate) & "# >= StartDate AND #" & u.getSQLDate(issueDate) & "# <= EndDate"

			Dim detail As ASObject = Nothing
			'Try to find the detail that matches the companyMedia and issueDate
			If companyMediaKey > 0 Then
				dv.RowFilter = "CompanyMediaKey = " & companyMediaKey.ToString & dateFilter
				If dv.Count > 0 Then
					detail = u.getASObjectFromDataRow(dv(0).Row)
				End If
				If detail Is Nothing Then
					'Try to find a detail with the companyMedia having no dates
					dv.RowFilter = "CompanyMediaKey = " & companyMediaKey.ToString & " AND StartDate IS NULL AND EndDate IS NULL"
					If dv.Count > 0 Then
						detail = u.getASObjectFromDataRow(dv(0).Row)
					End If
				End If
			End If
			' A companyMediaKey of 0 or less skips the vendor-specific filters and starts here.
			If detail Is Nothing Then
				'Try to find detail for null comanyMedia and the issue date
				dv.RowFilter = "CompanyMediaKey IS NULL" & dateFilter
				If dv.Count > 0 Then
					detail = u.getASObjectFromDataRow(dv(0).Row)
				End If
				If detail Is Nothing Then
					'Try to find a detail with no companyMedia and having no dates. This should be at least one row
					dv.RowFilter = "CompanyMediaKey IS NULL AND StartDate IS NULL AND EndDate IS NULL"
					If dv.Count > 0 Then
						detail = u.getASObjectFromDataRow(dv(0).Row)
					End If
				End If
			End If
			' detail stays Nothing when none of the four filters matches, and is sent that way.
			premiumAsOb("detail") = detail
			response("premiumDefaults") = premiumAsOb
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' #POKeys exists only on the connection that created it. AutoCloseConnection stays False until
	''' the summary dataset has been read, so the insert statements and sptPurchaseOrderWSSummary
	''' all run on that connection.
	''' </summary>
	Public Function getBuyWorksheetSummary(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim sql As String, parm As Array, buyKey As Long
		Dim ds As DataSet
		If Not initRequest(request) Then Return response
		d.AutoCloseConnection = False
		sql = "CREATE TABLE #POKeys (PurchaseOrderKey int NULL)"
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, sql, True)
		parm = parms("POKeys")
		' When POKeys is Nothing, the temp table is created but left empty.
		If Not parm Is Nothing Then
			For i As Integer = 0 To parm.Length - 1
				buyKey = u.OverrideBlank(parm(i), 0)
				' Each key is written with its own INSERT statement. Keys are concatenated into
				' the SQL text rather than passed as parameters.
				sql = "INSERT #POKeys (PurchaseOrderKey) VALUES (" & buyKey & ")"
				d.ExecNonQuery(CommandType.Text, sql, True)
			Next i
		End If
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@MediaWorksheetKey", u.OverrideBlank(parms("MediaWorksheetKey"), 0))
		ds = d.ExecuteDataset("sptPurchaseOrderWSSummary")
		' The summary returns three result sets, mapped in order to publication, market and item
		' data.
		addTable(ds.Tables(0), "summaryPublicationData")
		addTable(ds.Tables(1), "summaryMarketData")
		addTable(ds.Tables(2), "summaryItemData")
		d.AutoCloseConnection = True
		Return setResponse()
	End Function

#End Region
	''' <summary>
	''' Passes PurchaseOrderKey, LineNumber and UseBucketNumber from the request to
	''' sptPurchaseOrderDetailGetBucketSummary and returns its rows as "table".
	''' </summary>
	Public Function getBucketSummary(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
		d.AddParameter("@LineNumber", u.OverrideBlank(parms("LineNumber"), 0))
		d.AddParameter("@UseBucketNumber", u.OverrideBlank(parms("UseBucketNumber"), 0))
		addTable(d.ExecuteDataTable("sptPurchaseOrderDetailGetBucketSummary"), "table")
		Return setResponse()
	End Function
#Region "Update"
	''' <summary>
	''' Saves the worksheet header first. Only a non-negative return value leads on to saving
	''' budgets, then demos, then markets with goals, each step using the returned worksheet key.
	''' </summary>
	Public Overrides Function updateData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		If Not initRequest(request) Then Return response
		Dim worksheet As ASObject = parms("worksheet"), buyKey As Long, poKind As Short
		poKind = u.OverrideBlank(worksheet("POKind"), 0)
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetKey", u.OverrideBlank(worksheet("MediaWorksheetKey"), 0))
		d.AddParameter("@CompanyKey", companyKey)
		' @WorksheetID is an input-output varchar(50), so an ID set by the procedure can be read
		' back after the call.
		d.AddParameter("@WorksheetID", SqlDbType.VarChar, ParameterDirection.InputOutput, 50, u.OverrideBlank(worksheet("WorksheetID")))
		d.AddParameter("@WorksheetName", u.OverrideBlank(worksheet("WorksheetName")))
		d.AddParameter("@ClientKey", u.OverrideBlank(worksheet("ClientKey"), 0))
		d.AddParameter("@ProjectKey", u.OverrideBlank(worksheet("ProjectKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@StartDate", u.DBDateValue(worksheet("StartDate")))
		d.AddParameter("@EndDate", u.DBDateValue(worksheet("EndDate")))
		d.AddParameter("@BillingBase", u.OverrideBlank(worksheet("BillingBase"), 0))
		d.AddParameter("@BillingAdjPercent", u.OverrideBlank(worksheet("BillingAdjPercent"), 0.0, "", 2))
		d.AddParameter("@BillingAdjBase", u.OverrideBlank(worksheet("BillingAdjBase"), 0))
		d.AddParameter("@CommissionOnly", u.OverrideBlank(worksheet("CommissionOnly"), 0))
		d.AddParameter("@Comments", u.OverrideBlank(worksheet("Comments")))
		d.AddParameter("@LockBuyChanges", u.OverrideBlank(worksheet("LockBuyChanges"), 0))
		d.AddParameter("@LockOrdering", u.OverrideBlank(worksheet("LockOrdering"), 0))
		d.AddParameter("@LockBilling", u.OverrideBlank(worksheet("LockBilling"), 0))
		d.AddParameter("@LockVoucher", u.OverrideBlank(worksheet("LockVoucher"), 0))
		d.AddParameter("@Active", u.OverrideBlank(worksheet("Active"), 0))
		d.AddParameter("@TaskKey", u.OverrideBlank(worksheet("TaskKey"), 0))
		d.AddParameter("@POKind", poKind)
		d.AddParameter("@GLCompanyKey", u.OverrideBlank(worksheet("GLCompanyKey"), 0))
		d.AddParameter("@ClientProductKey", u.DBValue(u.OverrideBlank(worksheet("ClientProductKey"), 0), 0))
		d.AddParameter("@PrimaryBuyerKey", u.DBValue(u.OverrideBlank(worksheet("PrimaryBuyerKey"), 0)))
		d.AddParameter("@Frequency", u.DBValue(u.OverrideBlank(worksheet("Frequency"))))
		d.AddParameter("@Revision", u.DBValue(u.OverrideBlank(worksheet("Revision"), 0)))
		d.AddParameter("@DefaultLen", u.OverrideBlank(worksheet("DefaultLen"), 0))
		d.AddParameter("@MediaAuth", u.DBValue(u.OverrideBlank(worksheet("MediaAuth"))))
		d.AddParameter("@WorksheetPONumber", u.DBValue(u.OverrideBlank(worksheet("WorksheetPONumber"))))
		d.AddParameter("@AuthorizedBy", u.DBValue(u.OverrideBlank(worksheet("AuthorizedBy"), 0), 0))
		d.AddParameter("@AuthorizedDate", u.DBDateValue(worksheet("AuthorizedDate")))
		d.AddParameter("@BudgetVar", u.DBValue(u.OverrideBlank(worksheet("BudgetVar"), 0)))
		d.AddParameter("@FilterOptions", u.OverrideBlank(worksheet("FilterOptions")))
		d.AddParameter("@OneBuyPerOrder", u.OverrideBlank(worksheet("OneBuyPerOrder"), 0))
		d.AddParameter("@DoNotAppendNewBuys", u.OverrideBlank(worksheet("DoNotAppendNewBuys"), 0))
		d.ExecNonQuery("sptMediaWorksheetUpdate")
		' The procedure's return value is either an error code (negative) or the saved worksheet
		' key.
		Select Case d.ReturnValue
			Case -1
				appendError("There was a problem getting the Worksheet ID", "row")
			Case -2
				appendError("Client does not match the Project Client", "row")
			Case -3
				appendError("The company does not match the project company", "row")
			' Negative codes not matched above fall through to this message. For example, -7
			' reports "Error -7 occurred when saving the worksheet".
			Case Is < 0
				appendError("Error " & d.ReturnValue & " occurred when saving the worksheet", "row")
			Case Else
				' buyKey holds the worksheet key returned by sptMediaWorksheetUpdate. Every child
				' save below uses it.
				buyKey = d.ReturnValue
				response("key") = buyKey
				response("WorksheetID") = u.OverrideBlank(d.GetParameterValue("@WorksheetID"))
				' Budgets are replaced rather than merged: all rows for the worksheet are deleted,
				' then only non-zero budgets are inserted. Example: item 5 at 1000 and item 6 at 0
				' leaves a single row, for item 5.
				If parms("budget") Is Nothing = False Then
					Try
						' The transaction needs every command on one connection, so auto-close is
						' off until the Finally block restores it.
						d.AutoCloseConnection = False
						d.BeginTransaction()
						d.RemoveParameters()
						d.ExecNonQuery(CommandType.Text, "DELETE tMediaWorksheetBudget WHERE MediaWorksheetKey = " & buyKey.ToString, True)
						For Each t As ASObject In parms("budget")
							Dim budget As Double = u.OverrideBlank(t("Budget"), 0.0, "", 2)
							If budget <> 0 Then
								d.RemoveParameters()
								d.AddParameter("@MediaWorksheetKey", buyKey)
								d.AddParameter("@ItemKey", u.OverrideBlank(t("ItemKey"), 0))
								d.AddParameter("@Budget", budget)
								d.ExecNonQuery("sptMediaWorksheetBudgetUpdate")
							End If
						Next t
						d.CommitTransaction()
					Catch ex As Exception
						d.RollbackTransaction()
						appendError(ex.Message, "row")
					Finally
						d.AutoCloseConnection = True
					End Try
				End If
				' A request key of 0 means the worksheet was just inserted. The saved budgets are
				' returned so the client gets rows tied to the new key.
				If u.OverrideBlank(worksheet("MediaWorksheetKey"), 0) = 0 Then
					'returning budgets for an insert
					d.RemoveParameters()
					d.AddParameter("@MediaWorksheetKey", buyKey)
					addTable(d.ExecuteDataTable("sptMediaWorksheetBudgetGet"), "budget")
				End If

				' Demos are saved before markets because the market step reads the first demo from
				' tMediaWorksheetDemo.
				If parms("demo") Is Nothing = False Then
					updateDemo(parms("demo"), buyKey)
					addTable(getDemoData(buyKey), "demo")
				End If

				If parms("market") Is Nothing = False Then
					Dim mediaDemographicKey As Long = 0
					' Picks the demo with the lowest DisplayOrder, and the lowest key among ties.
					' Example: demos 40 and 41 at order 1 and demo 42 at order 2 give 40. With no
					' demo rows, the key stays 0.
					Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT MIN(MediaDemographicKey) AS MediaDemographicKey FROM tMediaWorksheetDemo (NOLOCK) WHERE MediaWorksheetKey = " & buyKey.ToString & " AND DisplayOrder = (SELECT MIN(DisplayOrder) FROM tMediaWorksheetDemo (NOLOCK) WHERE MediaWorksheetKey = " & buyKey.ToString & ")")
					If dr Is Nothing = False Then mediaDemographicKey = u.OverrideNull(dr("MediaDemographicKey"), 0)
					Try
						d.AutoCloseConnection = False
						d.BeginTransaction()
						d.RemoveParameters()
						' Markets and goals are both deleted and rebuilt inside one transaction,
						' so they are replaced together.
						d.ExecNonQuery(CommandType.Text, "DELETE tMediaWorksheetMarket WHERE MediaWorksheetKey = " & buyKey.ToString, True)
						d.ExecNonQuery(CommandType.Text, "DELETE tMediaGoal WHERE MediaWorksheetKey = " & buyKey.ToString, True)
						' #Goals is filled before the market procedure runs on the same connection
						' and transaction.
						Dim sql As String = "CREATE TABLE #Goals (MediaWorksheetKey int NULL, MediaDemographicKey int NULL, MediaMarketKey int NULL, Bucket int NULL, Amount money NULL, Goal decimal(24, 4) NULL, Hiatus tinyint NULL)"
						d.ExecNonQuery(CommandType.Text, sql, True)
						If parms("goal") Is Nothing = False Then
							For Each goal As ASObject In parms("goal")
								' Every goal row is given the first-demo key found above, or NULL
								' when that key is 0.
								sql = "INSERT #Goals (MediaWorksheetKey, MediaDemographicKey, MediaMarketKey, Bucket, Amount, Goal, Hiatus) VALUES (" & buyKey.ToString & ", " & IIf(mediaDemographicKey > 0, mediaDemographicKey.ToString, "NULL") & ", " & u.OverrideBlank(goal("MediaMarketKey"), 0) & ", " & u.OverrideBlank(goal("Bucket"), 0) & ", " & u.OverrideBlank(goal("Amount"), 0.0, "", 2) & ", " & u.OverrideBlank(goal("Goal"), 0) & ", " & u.OverrideBlank(goal("Hiatus"), 0) & ")"
								d.ExecNonQuery(CommandType.Text, sql, True)
							Next goal
						End If
						' sptMediaWorksheetMarketUpdate runs once per market object in the
						' request, after all goals are staged.
						For Each m As ASObject In parms("market")
							d.RemoveParameters()
							d.AddParameter("@MediaWorksheetKey", buyKey)
							d.AddParameter("@MediaMarketKey", u.OverrideBlank(m("MediaMarketKey"), 0))
							d.ExecNonQuery("sptMediaWorksheetMarketUpdate")
						Next m
						d.CommitTransaction()
					Catch ex As Exception
						d.RollbackTransaction()
						appendError(ex.Message, "row")
					Finally
						d.AutoCloseConnection = True
					End Try
				End If
		End Select
		Return setResponse()
	End Function

	''' <summary>
	''' The helper saves the line from item and ws. On success, either the whole buy or the listed
	''' premiums are cancelled. key, keyMap, revision and data from the save result are returned
	''' even when it reports errors.
	''' </summary>
	Public Function updateBuyLine(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			With buyHelper.updateLine(parms("item"), parms("ws"))
				If .hasErrors Then
					appendError(.errorMsg, "row")
				Else
					' A cancelBuy flag takes precedence: when it is set, cancelPrems is not looked
					' at.
					If u.OverrideBlank(parms("cancelBuy"), False) Then
						buyHelper.cancelBuy(parms("item"))
						response("cancelled") = 1
					Else
						'parms("cancelPrems") can have the keys of the premiums that need to be canceled
						Dim cancelPrems As Array = parms("cancelPrems")
						If cancelPrems Is Nothing = False AndAlso cancelPrems.Length > 0 Then
							buyHelper.cancelPremiums(cancelPrems)
							response("cancelled") = 1
						End If
					End If
				End If
				' Set whether or not errors were recorded, so the client always gets the save
				' result's key map and data.
				response("key") = .key
				response("keyMap") = .keyMap
				response("revision") = .revision
				response("data") = .data
			End With
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Returns the distinct PurchaseOrderKeys, out of the given buys, that have detail lines linked
	''' to voucher details.
	''' </summary>
	Public Function cancelValidate(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim buys As Array
		Dim buy As ASObject
		Dim buyKeys As String
		Dim keyString As String
		Dim dt As DataTable
		If Not initRequest(request) Then Return response
		buys = parms("Buys")
		' The list is seeded with "0" so the IN clause is never empty. Buys 10 and 11 give "0, 10,
		' 11".
		buyKeys = "0"
		For Each buy In buys
			buyKeys &= ", " & u.OverrideBlank(buy("PurchaseOrderKey"), 0)
		Next buy

		keyString = "select distinct pod.PurchaseOrderKey"
		keyString += " from tPurchaseOrderDetail pod (nolock)"
		keyString += " inner join tVoucherDetail vd (nolock) on pod.PurchaseOrderDetailKey = vd.PurchaseOrderDetailKey "
		keyString += " where pod.PurchaseOrderKey in (" & buyKeys & ")"
		d.RemoveParameters()
		dt = d.ExecuteDataTable(CommandType.Text, keyString)
		addTable(dt, "table")
		Return setResponse()
	End Function


	''' <summary>
	''' Nothing is done when "buckets" is absent. Otherwise the helper's result data goes back as
	''' "POData", or its error message is appended.
	''' </summary>
	Public Function saveBuckets(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim buckets As Array, poKind As Short
		Dim buyBucketHelper As BuyBase
		If Not initRequest(request) Then Return response
		buckets = parms("buckets")
		If buckets Is Nothing = False Then
			poKind = u.OverrideBlank(parms("poKind"), 1)
			buyBucketHelper = createBuyObject(poKind)
			With buyBucketHelper.saveBuckets(buckets)
				If .hasErrors Then
					appendError(.errorMsg, "row")
				Else
					response("POData") = .data
				End If
			End With
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Deletion is delegated to the helper. Only its error message, if any, is passed back.
	''' </summary>
	Public Function deleteBuyLine(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short
		Dim buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			With buyHelper.deleteLine(parms("item"))
				If .hasErrors Then appendError(.errorMsg, "row")
			End With
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' Wraps the demo payload in a DataManager and stamps each line with the worksheet key through
	''' setParentKey. updateDM is given updateDemoLine in both of its first two delegate slots and
	''' deleteDemoLine in the third.
	''' </summary>
	Public Sub updateDemo(ByVal demoParm As ASObject, ByVal mediaWorksheetKey As Long)
		Dim demoDM As New DataManager(demoParm)
		demoDM.setParentKey("MediaWorksheetKey", 0, mediaWorksheetKey)
		updateDM(demoDM, "Demos", "MediaWorksheetDemoKey", AddressOf updateDemoLine, AddressOf updateDemoLine, AddressOf deleteDemoLine)
	End Sub
	''' <summary>
	''' A MediaWorksheetDemoKey of 0 is passed as-is. The procedure's return value goes back to
	''' updateDM.
	''' </summary>
	Private Function updateDemoLine(ByVal item As ASObject) As Long
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetDemoKey", u.OverrideBlank(item("MediaWorksheetDemoKey"), 0))
		d.AddParameter("@MediaWorksheetKey", u.OverrideBlank(item("MediaWorksheetKey"), 0))
		d.AddParameter("@MediaDemographicKey", u.OverrideBlank(item("MediaDemographicKey"), 0))
		d.AddParameter("@DemoType", u.OverrideBlank(item("DemoType")))
		d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0))
		d.ExecNonQuery("sptMediaWorksheetDemoUpdate")
		Return d.ReturnValue
	End Function
	''' <summary>
	''' Removes one demo line by its MediaWorksheetDemoKey.
	''' </summary>
	Private Sub deleteDemoLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetDemoKey", u.OverrideBlank(item("MediaWorksheetDemoKey"), 0))
		d.ExecNonQuery("sptMediaWorksheetDemoDelete")
	End Sub
	''' <summary>
	''' Approval goes by PurchaseOrderKey, while unApprove hands the helper the whole item object.
	''' </summary>
	Public Function approve(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			With buyHelper.approve(u.OverrideBlank(parms("PurchaseOrderKey"), 0))
				If .hasErrors Then appendError(.errorMsg, "row")
			End With
		End If
		Return setResponse()
	End Function

	Public Function unApprove(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			With buyHelper.unapprove(parms("item"))
				If .hasErrors Then appendError(.errorMsg, "row")
			End With
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' Assigns media orders to unnumbered, status-4 buys from the request, grouped by vendor, then
	''' marks all status-4 requested buys as printed.
	''' </summary>
	Public Function setPrinted(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim mediaWorksheetKey As Long, iOBPO As Long, sql As String, keys As Array, poKey As Long, keyString As String
		Dim buyOrders As ArrayList, dvPO As DataView
		Dim lastCM As Long, lastOrder As Long
		If Not initRequest(request) Then Return response
		mediaWorksheetKey = u.OverrideBlank(parms("mediaWorksheetKey"), 0)
		iOBPO = u.OverrideBlank(parms("OneBuyPerOrder"), 0)
		sql = ""
		Dim donotAppend As Long = u.OverrideBlank(parms("DoNotAppendNewBuys"), 0)
		keys = parms("keys")
		' Only keys above 0 are collected. The "0" seed keeps the IN list valid when no key is
		' kept.
		keyString = "0"
		buyOrders = New ArrayList
		lastCM = -1 : lastOrder = -1
		Try
			Dim i2 As Integer
			For i2 = 0 To keys.Length - 1
				poKey = u.OverrideBlank(keys(i2), 0)
				If poKey > 0 Then
					buyOrders.Add(poKey)
					keyString &= "," & poKey.ToString
				End If
			Next
			' Sorting keeps each CompanyMediaKey's rows together, with already-printed rows first,
			' so an existing media order can be carried forward to unnumbered rows of the same
			' vendor.
			sql = "SELECT PurchaseOrderKey, DateSent, PurchaseOrderNumber, ISNULL(MediaOrderKey, 0) AS MediaOrderKey, Status, CompanyMediaKey, ISNULL(Printed, 0) AS Printed, InternalID FROM tPurchaseOrder (nolock) WHERE PurchaseOrderKey IN (" & keyString & ") ORDER BY CompanyMediaKey, Status, ISNULL(Printed, 0) DESC, PurchaseOrderNumber, InternalID"
			Dim drv As DataRowView
			dvPO = d.ExecuteDataView(CommandType.Text, sql)
			For Each drv In dvPO
				' On the first row, lastOrder starts from that row's own MediaOrderKey. lastCM
				' stays -1, so the first row counts as a vendor change.
				If lastCM = -1 Then
					lastCM = -1
					lastOrder = u.OverrideBlank(drv("MediaOrderKey"), 0)
				End If
				' DoNotAppendNewBuys is reloaded at each vendor change. Once one new order has
				' been made, donotAppend drops to 0, so later buys of that vendor append to that
				' order.
				If u.OverrideBlank(drv("CompanyMediaKey"), 0) <> lastCM Then
					donotAppend = u.OverrideBlank(parms("DoNotAppendNewBuys"), 0)
				End If
				' A row is numbered only if it has no PurchaseOrderNumber, has Status 4, and was
				' among the requested keys.
				If u.OverrideBlank(drv("PurchaseOrderNumber")).Length = 0 And drv("Status") = 4 And buyOrders.Contains(CLng(drv("PurchaseOrderKey"))) Then
					' Example for vendor 7 with A printed on order 90, then unnumbered B and C:
					' with both flags 0, B and C join order 90. With DoNotAppendNewBuys set to 1,
					' B gets a new order and C joins it. With OneBuyPerOrder set to 1, each gets
					' its own order.
					If u.OverrideBlank(drv("CompanyMediaKey"), 0) <> lastCM Or lastOrder = 0 Or donotAppend = 1 Or iOBPO = 1 Then
						donotAppend = 0
						d.RemoveParameters()
						d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
						d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"))
						d.ExecNonQuery("sptMediaOrderUpdate")
						' The new order key is written into the view so the next row can carry it
						' as lastOrder.
						drv("MediaOrderKey") = d.ReturnValue
					Else
						d.RemoveParameters()
						d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
						d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"))
						d.AddParameter("@MediaOrderKey", lastOrder)
						d.ExecNonQuery("sptMediaOrderUpdate")
						drv("MediaOrderKey") = lastOrder
					End If
				End If
				' Carries this row's vendor and order forward for the next row's decision.
				lastCM = u.OverrideBlank(drv("CompanyMediaKey"), 0)
				lastOrder = u.OverrideBlank(drv("MediaOrderKey"), 0)
			Next
			' Stamps Printed and DateSent on every requested status-4 buy, including ones that
			' already had a number.
			sql = "UPDATE tPurchaseOrder SET Printed = 1, DateSent = GETDATE() WHERE PurchaseOrderKey IN (" & keyString & ") AND Status = 4"
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sql, True)
			dt = d.ExecuteDataTable(CommandType.Text, "SELECT PurchaseOrderKey, DateSent, PurchaseOrderNumber, MediaOrderKey, Status, CompanyMediaKey, Printed, InternalID FROM tPurchaseOrder (NOLOCK) WHERE PurchaseOrderKey IN (" & keyString & ")")
			addTable(dt, "table")
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try
		Return setResponse()
	End Function

	''' <summary>
	''' Numbers and prints many buys in one procedure call. The keys are staged in #po, and the
	''' connection stays open until that procedure has run.
	''' </summary>
	Public Function setPrintedMultiple(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim mediaWorksheetKey As Long
		Dim sql As String
		Dim keys As Array
		Dim keyString As String
		Dim poKey As Long
		Dim poNumberError As Long
		If Not initRequest(request) Then Return response
		mediaWorksheetKey = u.OverrideBlank(parms("mediaWorksheetKey"), 0)
		sql = ""
		keys = parms("keys")
		keyString = "0"
		d.AutoCloseConnection = False
		Try

			d.RemoveParameters()
			sql = "create table #po (PurchaseOrderKey int null)"
			d.ExecNonQuery(CommandType.Text, sql, True)
			For i2 As Integer = 0 To keys.Length - 1
				poKey = u.OverrideBlank(keys(i2), 0)
				' Every key, including 0, goes into #po, while keyString collects only keys above
				' 0.
				sql = "insert #po (PurchaseOrderKey) values (" & poKey & ")"
				d.ExecNonQuery(CommandType.Text, sql, True)
				If poKey > 0 Then
					keyString &= "," & poKey.ToString
				End If
			Next

			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptMediaOrderUpdateMultiple", True)
			' Any return value other than 1 is reported to the client as PurchaseOrderNumberError
			' = 1.
			If d.ReturnValue <> 1 Then
				poNumberError = 1
			End If
			' #po is not needed after the procedure, so the connection is closed before the
			' plain-SQL update.
			d.CloseConnection()
			sql = "UPDATE tPurchaseOrder " & vbCrLf
			sql &= " SET Printed = 1, DateSent = GETDATE() " & vbCrLf
			' Stamps the requested buys and any other buys that share a media order with them,
			' provided they have a media order and Status 4.
			sql &= " WHERE MediaOrderKey > 0  " & vbCrLf
			sql &= " AND Status = 4 " & vbCrLf
			sql &= " AND ( " & vbCrLf
			sql &= "     PurchaseOrderKey IN (" & keyString & ")  " & vbCrLf
			sql &= "     OR " & vbCrLf
			sql &= "     MediaOrderKey in (select MediaOrderKey from tPurchaseOrder (nolock) where PurchaseOrderKey IN (" & keyString & ")  )" & vbCrLf
			sql &= "     ) " & vbCrLf
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sql, True)

			sql = "SELECT po.PurchaseOrderKey, po.DateSent, po.PurchaseOrderNumber, po.MediaOrderKey, po.Status, po.CompanyMediaKey, po.Printed, po.InternalID " & vbCrLf
			sql &= " ,mo.Revision as MediaOrderRevision " & vbCrLf
			sql &= " FROM tPurchaseOrder po (NOLOCK) " & vbCrLf
			' The left join keeps requested buys that have no media order, with a null revision.
			sql &= " LEFT OUTER JOIN tMediaOrder mo (NOLOCK) ON po.MediaOrderKey = mo.MediaOrderKey " & vbCrLf
			sql &= " WHERE ( po.PurchaseOrderKey IN (" & keyString & ")" & vbCrLf
			sql &= "     OR " & vbCrLf
			sql &= "     po.MediaOrderKey in (select MediaOrderKey from tPurchaseOrder (nolock) where PurchaseOrderKey IN (" & keyString & ")  )" & vbCrLf
			sql &= " ) " & vbCrLf
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			addTable(dt, "table")
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		' Added whether or not an exception occurred. It stays 0 if the failure came before the
		' procedure's return value was checked.
		data.Add("PurchaseOrderNumberError", poNumberError)
		Return setResponse()
	End Function
	Public Function setEmailedMultiple(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim mediaWorksheetKey As Long
		Dim sql As String
		Dim keys As Array
		Dim keyString As String
		Dim poKey As Long
		Dim poNumberError As Long
		If Not initRequest(request) Then Return response
		mediaWorksheetKey = u.OverrideBlank(parms("mediaWorksheetKey"), 0)
		sql = ""
		keys = parms("keys")
		keyString = "0"
		d.AutoCloseConnection = False
		Try

			d.RemoveParameters()
			sql = "create table #po (PurchaseOrderKey int null)"
			d.ExecNonQuery(CommandType.Text, sql, True)
			For i2 As Integer = 0 To keys.Length - 1
				poKey = u.OverrideBlank(keys(i2), 0)
				sql = "insert #po (PurchaseOrderKey) values (" & poKey & ")"
				d.ExecNonQuery(CommandType.Text, sql, True)
				If poKey > 0 Then
					keyString &= "," & poKey.ToString
				End If
			Next

			'Update the PONumber
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
			d.AddParameter("@Print", 0)

			d.ExecNonQuery(CommandType.StoredProcedure, "sptMediaOrderUpdateMultiple", True)
			If d.ReturnValue <> 1 Then
				poNumberError = 1
			End If
			d.CloseConnection()

			'we only want to get the ones that were just printed/numbered
			sql = "SELECT po.PurchaseOrderKey, po.DateSent, po.PurchaseOrderNumber, po.MediaOrderKey, po.Status, po.CompanyMediaKey, po.Printed, po.Emailed, po.InternalID " & vbCrLf
			sql &= " ,mo.Revision as MediaOrderRevision " & vbCrLf
			sql &= " FROM tPurchaseOrder po (NOLOCK) " & vbCrLf
			' The inner join keeps only buys that have a media order.
			sql &= " INNER JOIN tMediaOrder mo (NOLOCK) ON po.MediaOrderKey = mo.MediaOrderKey " & vbCrLf
			sql &= " WHERE ( po.PurchaseOrderKey IN (" & keyString & ")" & vbCrLf
			sql &= "     OR " & vbCrLf
			sql &= "     po.MediaOrderKey in (select MediaOrderKey from tPurchaseOrder (nolock) where PurchaseOrderKey IN (" & keyString & ")  )" & vbCrLf
			sql &= " ) " & vbCrLf
			d.RemoveParameters()
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			addTable(dt, "po")
			'We want all the orders for email.  This is for both ones that were printed previously (postings) and the ones that just were printed/numbered
			sql = "select min(po.PurchaseOrderKey) as PurchaseOrderKey, po.MediaWorksheetKey, po.MediaOrderKey, mo.OrderNumber as PurchaseOrderNumber" & vbCrLf
			sql &= ",cm.MEmail as Email, cm.Name as CompanyMediaName "
			sql &= " ,mo.Revision as MediaOrderRevision " & vbCrLf
			sql &= " FROM tPurchaseOrder po (NOLOCK) " & vbCrLf
			sql &= " INNER JOIN tMediaOrder mo (NOLOCK) ON po.MediaOrderKey = mo.MediaOrderKey " & vbCrLf
			sql &= " INNER JOIN tCompanyMedia cm (NOLOCK) ON po.CompanyMediaKey = cm.CompanyMediaKey " & vbCrLf
			sql &= " WHERE ( po.PurchaseOrderKey IN (" & keyString & ")" & vbCrLf
			sql &= "     OR " & vbCrLf
			sql &= "     po.MediaOrderKey in (select MediaOrderKey from tPurchaseOrder (nolock) where PurchaseOrderKey IN (" & keyString & ")  )" & vbCrLf
			sql &= " ) " & vbCrLf
			sql &= " group by po.MediaWorksheetKey, po.MediaOrderKey, mo.OrderNumber, cm.MEmail, cm.Name, mo.Revision " & vbCrLf
			sql &= " order by mo.OrderNumber "
			d.RemoveParameters()
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			addTable(dt, "mo")


		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		data.Add("PurchaseOrderNumberError", poNumberError)
		Return setResponse()
	End Function
	''' <summary>
	''' Only the "errors" entry of the helper's prebill result is copied into the response.
	''' </summary>
	Public Function prebill(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim poKind As Short, buyHelper As BuyBase, response2 As ASObject
		If Not initRequest(request) Then Return response
		poKind = u.OverrideBlank(parms("poKind"), 1)
		buyHelper = createBuyObject(poKind)
		If buyHelper Is Nothing = False Then
			response2 = buyHelper.prebill(parms("header"))
			If response2.ContainsKey("errors") Then response("errors") = response2("errors")
		End If
		Return setResponse()
	End Function
	''' <summary>
	''' The worksheet row is read before deletion so its ID, name, customer and project are still
	''' there for the event log.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
		Dim dr As DataRow, code As String = "", name As String = "", customerID As String = ""
		Dim projectKey As Long
		Dim newMessage As String = ""
		If Not initRequest(request) Then Return response
		Dim fn As New Framework.Functions
		Dim sess As New DBSession
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetKey", u.OverrideBlank(parms("MediaWorksheetKey"), 0))
		dr = d.ExecuteDataRow("sptMediaWorksheetGet")
		If dr Is Nothing = False Then
			code = u.OverrideNull(dr("WorksheetID"))
			name = u.OverrideNull(dr("WorksheetName"))
			customerID = u.OverrideNull(dr("CustomerID"))
			projectKey = u.OverrideNull(dr("ProjectKey"), 0)
		End If
		d.RemoveParameters()
		d.AddParameter("@MediaWorksheetKey", u.OverrideBlank(parms("MediaWorksheetKey"), 0))
		d.ExecNonQuery("sptMediaWorksheetDelete")

		Dim code2 As Long
		' Codes -1 to -5 have their own messages. Lower codes are shifted by 100 for the message,
		' so -101 reports "error 1".
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					appendError("Some orders have been billed.", "row")
				Case -2
					appendError("Some orders have been applied to vendor invoices", "row")
				Case -3
					appendError("Some orders are not cancelled", "row")
				Case -4
					appendError("Some cancelled orders are not printed or emailed.", "row")
				Case -5
					appendError("Error deleting the worksheet", "row")
				Case Else
					code2 = d.ReturnValue + 100
					appendError("Error deleting an order, error " & code2, "row")
			End Select
		Else 'For the The deletion activities 06-28-2018
			' The deletion is logged only on success, with the worksheet ID and name in the
			' message, under the deleting user's session.
			newMessage = "Media Worksheet " & code & " was deleted"
			newMessage &= " (" & name & ")"
			sess.Load("user", userKey)
			fn.LogEvent(sess, "Media Worksheet", 0, "Deleted", projectKey, newMessage, code, customerID)
		End If

		Return setResponse()
	End Function
	''' <summary>
	''' Stamps status-4 buys as printed from a comma-separated key string, then logs each key. An
	''' empty string does nothing.
	''' </summary>
	Public Shared Sub markBuysAsPrinted(ByVal companyKey As Long, userKey As Long, ByVal poKeys As String)
		Dim dbTmp As New DAL
		Dim u As New Utilities
		Dim dbSQL As String = ""
		If u.OverrideBlank(poKeys).Length = 0 Then
			Exit Sub
		End If

		Dim keys As String() = poKeys.Split(",")
		Dim keyList As String = "0"
		For Each k As String In keys
			' Each key goes through CLng, so the IN list holds only numbers. "12,15" gives
			' "0,12,15".
			keyList &= "," & CLng(u.OverrideBlank(k, 0)).ToString
		Next
		dbSQL = "Update tPurchaseOrder Set Printed = 1 Where Status = 4 and PurchaseOrderKey in (" & keyList & ")"
		dbTmp.ExecNonQuery(CommandType.Text, dbSQL, True)

		' Every key in the string is logged, including keys whose buy was not status 4 and so was
		' not updated.
		For Each k As String In keys
			BuyBase.logBuyPrinted(companyKey, userKey, u.OverrideBlank(k, 0))
		Next
	End Sub
	''' <summary>
	''' Same flow as markBuysAsPrinted, but sets Emailed and logs through logBuyEmailed.
	''' </summary>
	Public Shared Sub markBuysAsEmailed(ByVal companyKey As Long, userKey As Long, ByVal poKeys As String)
		Dim dbTmp As New DAL
		Dim u As New Utilities
		Dim dbSQL As String = ""
		If u.OverrideBlank(poKeys).Length = 0 Then
			Exit Sub
		End If

		Dim keys As String() = poKeys.Split(",")
		Dim keyList As String = "0"
		For Each k As String In keys
			keyList &= "," & CLng(u.OverrideBlank(k, 0)).ToString
		Next
		dbSQL = "Update tPurchaseOrder Set Emailed = 1 Where Status = 4 and PurchaseOrderKey in (" & keyList & ")"
		dbTmp.ExecNonQuery(CommandType.Text, dbSQL, True)

		For Each k As String In keys
			BuyBase.logBuyEmailed(companyKey, userKey, u.OverrideBlank(k, 0))
		Next
	End Sub
#End Region
End Class
End Namespace
